' Works out which answers of a glass-thickness question are shown for the current window
' configuration, and may pick one for the user. It climbs to the top-level window, reads its
' answers and product checks into local flags, and then runs a series of If blocks to decide
' whether the question applies at all and which thickness key (such as "GT8" or "DoubleTriple")
' governs it. That key is looked up for each answer in attribute table "250" to set visibility.
' Sizes of the glass sub-units can then hide "Triple Glazed", and when translation is allowed the
' current answer is copied from the Glass question. The question is then passed to the shared
' internal-answer check, to ValidateCurrentQuestion and, for corner units, to SyncCornerUnitQA, in
' that order.
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.UserLibrary


Partial Public Class WindowQuestionFiltering_Glass
    Inherits VSAPKLibrary

    ''' <summary>
    ''' The question object is changed in place through its members, and the ByRef parameter itself
    ''' is never reassigned. A Nothing question ends the routine at once, so every later use of
    ''' GlassThickness can assume it exists.
    ''' </summary>
    Private Sub FilterGlassThickness(ByVal SourceWindow As WeltaRia.AWindow, ByRef GlassThickness As Question)
        If GlassThickness Is Nothing Then Exit Sub
        ' Stays "" only when GlassThicknessValid ends up false. When it is true, the last two
        ' branches of the ElseIf chain below always assign a key, so the lookup block near the end
        ' is skipped exactly when the question is disabled.
        Dim ValidThickness As String = ""
        ' Holds the table result for one answer at a time. Only the exact text "True" makes an
        ' answer visible.
        Dim tmpAnswerValid As String = ""
        Dim IsCustomUnit, Is4500, Is4500Fixed, IsComplementaryProducts, IsCasement, IsAwning, IsCasementProduct, IsComponentPartsHardwareNoGlass, IsCasementAwningPicture, IsCasementAwningTransom, IsHeritage, IsDoubleHung As Boolean
        Dim IsClassic, IsInswingFrenchCasement, IsInswingCasement, IsDirectSet, IsVinyl, IsLatitude, IsWindquest, IsKlearVue, IsWideStiles, IsForgent As Boolean
        Dim IsExteriorDoor, IsLiftandSlide, IsMultiSlide, IsOtherShape, IsCornerSection, IsFoldingDoorOrWindow, IsSlidingDoor As Boolean
        Dim IsDoor, IsSingleHung, IsVistaLuxeAL, IsVistaLuxe, IsVistaLuxeDirectSet, IsComponentPartsHardware, IsPivotDoor As Boolean
        Dim IsDoubleHungBay, IsSingleHungBay, IsDoubleSingleHungStudio, IsDoubleSingleHungTransom, IsDoubleHungTransom As Boolean
        Dim IsSingleHungTransom, IsSingleHungStudio, IsSingleSlider, IsDoubleHungStudio, IsSingleSliding, IsDoubleSliding As Boolean
        Dim IsTripleSlider, IsPictureSlider, IsTripleSliding, IsQuadSliding, IsSashKit, IsPocketWindow, IsGeometric, IsRectangle, IsBay, IsMiteredCorner As Boolean
        Dim IsComponentPartsGlazingBead, IsComponentPartsStopsNeedGlassOption, IsComponentPartsPDLKit, IsStandAloneComponentPartsGlass, IsFSCExteriorDoor As Boolean
        Dim IsLooseScreen, IsTiltTurn, IsUltra, IsVivante, IsBoxedCornerPost, IsMiteredCornerWithoutPost, IsFSCSlidingDoor, IsFSCSlidingDoorTransom, IsSlidingDoorTransom, IsSwingingDoorTransom, IsFSCSwingingDoorTransom, IsInternal, RunFentechBOM As Boolean
        Dim tmpPanelStyle, tmpModel, tmpFrameType, tmpFrameTypeValue, tmpSashMaterial, tmpPerformance, tmpGlass, tmpPanelThickness, tmpSideliteOperation, tmpUnitType, tmpNominalSize, tmpNumOfPiecesofGlass, tmpSize, PTACLouver As String

        ' Extra answer names handed to ValidateInternalAnswers at the end. The only entry added
        ' here is "Single Glazed", in the Latitude exception.
        Dim li As System.Collections.Generic.List(Of String) = New System.Collections.Generic.List(Of String)
        Dim tmpWindow, tmpGlassWindow As WeltaRia.Window
        Dim oWindow As WeltaRia.WindowList
        Dim GlassThicknessValid, LargeGlassValid, valid As Boolean
        ' The dimension variables are filled from glass sub-units further down.
        ' UseNumOfPiecesofGlassOption is the numeric form of the piece-count answer.
        Dim tmpLength, tmpWidth, tmpGlazingHeight, tmpGlazingWidth, UseNumOfPiecesofGlassOption As Single

        'Get top most parent window
        tmpWindow = SourceWindow
        ' Walks up ParentWindow until the root is reached. Question reads and most product checks
        ' use this root. IsNewKDoorPanels, UseCGImyQ, IsComponentPartsStopsNeedGlassOption, the
        ' translation checks and the final validations use SourceWindow instead.
        Do Until tmpWindow.ParentWindow Is Nothing
            tmpWindow = tmpWindow.ParentWindow
        Loop

        'get Question Values
        tmpModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(tmpWindow, "Unit", "Model", True, "")
        ' Every read passes "" as its default. The tests below treat "" as unanswered: for
        ' example, PTACLouver = "" is accepted the same as "No" in the 4500 block, and
        ' tmpFrameType = "" counts as an allowed VistaLuxe frame type.
        tmpUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(tmpWindow, "Unit", "Unit Type", True, "")
        tmpPanelThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(tmpWindow, "Unit", "Panel Thickness", True, "")
        tmpSashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(tmpWindow, "Unit", "Sash Material", True, "")
        tmpPerformance = CSSharedFunctions.GetQuestionCurrentBackEndValue(tmpWindow, "Performance", "Performance", True, "")
        PTACLouver = CSSharedFunctions.GetQuestionCurrentBackEndValue(tmpWindow, "PTAC", "PTAC Louver", True, "")
        tmpFrameType = CSSharedFunctions.GetQuestionCurrentBackEndValue(tmpWindow, "Unit", "Frame Style", True, "")
        tmpPanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(tmpWindow, "Unit", "Panel Style", True, "")
        tmpSideliteOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(tmpWindow, "Unit", "Sidelite Operation", True, "")
        tmpFrameTypeValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(tmpWindow, "Unit", "Frame Type", True, "")
        tmpGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(tmpWindow, "Component Parts", "Minimum DP Rating For Glass", True, "")
        tmpNumOfPiecesofGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(tmpWindow, "Item Information", "Number of Pieces of Glass Required", True, "")
        UseNumOfPiecesofGlassOption = CommonConstants.Frac2Num(tmpNumOfPiecesofGlass)

        'Product Checks
        IsWideStiles = CSSharedFunctions.CC_IsWideStiles(tmpWindow)
        IsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(tmpWindow)
        IsLiftandSlide = CSSharedFunctions.CC_IsLiftandSlide(tmpWindow)
        IsMultiSlide = CSSharedFunctions.CC_IsMultiSlide(tmpWindow)
        IsDoor = CSSharedFunctions.CC_IsDoor(tmpWindow)
        IsSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(tmpWindow)
        IsSlidingDoorTransom = CSSharedFunctions.CC_IsSlidingDoorTransom(tmpWindow)
        IsSwingingDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(tmpWindow)

        IsDoubleSingleHungStudio = CSSharedFunctions.CC_IsDoubleSingleHungStudio(tmpWindow)
        IsDoubleHung = CSSharedFunctions.CC_IsDoubleHung(tmpWindow)
        IsSingleHung = CSSharedFunctions.CC_IsSingleHung(tmpWindow)
        IsDoubleHungBay = CSSharedFunctions.CC_IsDoubleHungBay(tmpWindow)
        IsSingleHungBay = CSSharedFunctions.CC_IsSingleHungBay(tmpWindow)
        IsTripleSlider = CSSharedFunctions.CC_IsTripleSlider(tmpWindow)
        IsPictureSlider = CSSharedFunctions.CC_IsPictureSlider(tmpWindow)
        IsSingleSlider = CSSharedFunctions.CC_IsSingleSlider(tmpWindow)
        IsSingleHungTransom = CSSharedFunctions.CC_IsSingleHungTransom(tmpWindow)
        IsDoubleHungTransom = CSSharedFunctions.CC_IsDoubleHungTransom(tmpWindow)
        IsDoubleSingleHungTransom = CSSharedFunctions.CC_IsDoubleSingleHungTransom(tmpWindow)
        IsSingleHungStudio = CSSharedFunctions.CC_IsSingleHungStudio(tmpWindow)
        IsDoubleHungStudio = CSSharedFunctions.CC_IsDoubleHungStudio(tmpWindow)
        IsSingleSliding = CSSharedFunctions.CC_IsSingleSliding(tmpWindow)
        IsDoubleSliding = CSSharedFunctions.CC_IsDoubleSliding(tmpWindow)
        IsTripleSliding = CSSharedFunctions.CC_IsTripleSliding(tmpWindow)
        IsQuadSliding = CSSharedFunctions.CC_IsQuadSliding(tmpWindow)
        IsSashKit = CSSharedFunctions.CC_IsSashKit(tmpWindow)
        IsPocketWindow = CSSharedFunctions.CC_IsPocketWindow(tmpWindow)

        IsCasement = CSSharedFunctions.CC_IsCasement(tmpWindow)
        IsAwning = CSSharedFunctions.CC_IsAwning(tmpWindow)
        IsCasementAwningPicture = CSSharedFunctions.CC_IsCasementAwningPicture(tmpWindow)
        IsCasementAwningTransom = CSSharedFunctions.CC_IsCasementAwningTransom(tmpWindow)
        IsCasementProduct = CSSharedFunctions.CC_IsCasementProduct(tmpWindow)
        IsInswingCasement = CSSharedFunctions.CC_IsInswingCasement(tmpWindow)
        IsInswingFrenchCasement = CSSharedFunctions.CC_IsInswingFrenchCasement(tmpWindow)

        IsVistaLuxeDirectSet = CSSharedFunctions.CC_IsVistaLuxeDirectSet(tmpWindow)
        IsDirectSet = CSSharedFunctions.CC_IsDirectSet(tmpWindow)

        Is4500Fixed = CSSharedFunctions.CC_Is4500Fixed(tmpWindow)
        IsGeometric = CSSharedFunctions.CC_IsGeometric(tmpWindow)
        IsRectangle = CSSharedFunctions.CC_IsRectangle(tmpWindow)
        IsBay = CSSharedFunctions.CC_IsBay(tmpWindow)
        IsTiltTurn = CSSharedFunctions.CC_IsTiltTurn(tmpWindow)
        IsUltra = CSSharedFunctions.CC_IsUltra(tmpWindow)
        IsHeritage = CSSharedFunctions.CC_IsHeritage(tmpWindow)
        IsClassic = CSSharedFunctions.CC_IsClassic(tmpWindow)
        IsVinyl = CSSharedFunctions.CC_IsVinyl(tmpWindow)
        IsLatitude = CSSharedFunctions.CC_IsLatitude(tmpWindow)
        IsWindquest = CSSharedFunctions.CC_IsWindquest(tmpWindow)
        IsKlearVue = CSSharedFunctions.CC_IsKlearVue(tmpWindow)
        IsForgent = CSSharedFunctions.CC_IsForgent(tmpWindow)
        RunFentechBOM = CSSharedFunctions.CC_RunFentechBOM(tmpWindow)

        IsCustomUnit = CSSharedFunctions.CC_IsCustomUnit(tmpWindow)
        IsOtherShape = CSSharedFunctions.CC_IsOtherShape(tmpWindow)

        IsStandAloneComponentPartsGlass = CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(tmpWindow)
        IsFoldingDoorOrWindow = CSSharedFunctions.CC_IsFoldingDoorOrWindow(tmpWindow)

        Is4500 = CSSharedFunctions.CC_Is4500(tmpWindow)

        IsVivante = CSSharedFunctions.CC_IsVivante(tmpWindow)
        IsVistaLuxe = CSSharedFunctions.CC_IsVistaLuxe(tmpWindow)
        IsVistaLuxeAL = CSSharedFunctions.CC_IsVistaLuxeAL(tmpWindow)
        IsMiteredCorner = CSSharedFunctions.CC_IsMiteredCorner(tmpWindow)
        IsBoxedCornerPost = CSSharedFunctions.CC_IsBoxedCornerPost(tmpWindow)
        IsMiteredCornerWithoutPost = CSSharedFunctions.CC_IsMiteredCornerWithoutPost(tmpWindow)
        IsCornerSection = CSSharedFunctions.CC_IsCornerSection(tmpWindow)
        IsFSCSlidingDoor = CSSharedFunctions.CC_IsFSCSlidingDoor(tmpWindow)
        IsFSCSlidingDoorTransom = CSSharedFunctions.CC_IsFSCSlidingDoorTransom(tmpWindow)
        IsFSCExteriorDoor = CSSharedFunctions.CC_IsFSCExteriorDoor(tmpWindow)
        IsFSCSwingingDoorTransom = CSSharedFunctions.CC_IsFSCSwingingDoorTransom(tmpWindow)

        IsComplementaryProducts = CSSharedFunctions.CC_IsComplementaryProducts(tmpWindow)
        IsPivotDoor = CSSharedFunctions.CC_IsPivotDoor(tmpWindow)

        IsInternal = CSSharedFunctions.CC_IsInternal(tmpWindow)

        'Test to see if new kDoorPanel QA was set.
        Dim IsNewKDoorPanels As Boolean = CSSharedFunctions.CC_IsNewKDoorPanels(SourceWindow)
        Dim UseCGImyQ As Boolean = CSSharedFunctions.CC_IsCGImyQ(SourceWindow)

        'Component Parts Checks
        IsComponentPartsHardware = CSSharedFunctions.CC_IsComponentPartsHardware(tmpWindow)
        IsComponentPartsHardwareNoGlass = CSSharedFunctions.CC_IsComponentPartsHardwareNoGlass(tmpWindow)
        IsComponentPartsGlazingBead = CSSharedFunctions.CC_IsComponentPartsGlazingBead(tmpWindow)
        ' Unlike the other component-part checks, this one uses SourceWindow, not the top-level
        ' window.
        IsComponentPartsStopsNeedGlassOption = CSSharedFunctions.CC_IsComponentPartsStopsNeedGlassOption(SourceWindow)
        IsComponentPartsPDLKit = CSSharedFunctions.CC_IsComponentPartsPDLKit(tmpWindow)

        IsLooseScreen = CSSharedFunctions.CC_IsLooseScreen(tmpWindow)


        'default Glass Questions to hide.
        GlassThicknessValid = False

        ' Heritage or Ultra units qualify when they are casement products, or swinging or sliding
        ' door transoms whose model names contain "Crank Out" or "Push Out".
        If (IsUltra Or IsHeritage) And _
            (IsCasementProduct Or _
             ((IsSwingingDoorTransom Or IsSlidingDoorTransom) And _
             (tmpModel.Contains("Crank Out") Or _
              tmpModel.Contains("Push Out")))) Then
            GlassThicknessValid = True
        End If
        If (IsUltra Or IsHeritage) And _
           (tmpModel.Contains("Traditional") Or _
            tmpModel.Contains("Sterling") Or _
            tmpModel = "Old World Classic" Or _
            tmpModel.Contains("Majesta") Or _
            IsPocketWindow) Then
            GlassThicknessValid = True
        End If
        'VINYL VISTA QUESTIONS
        If IsVivante OrElse IsVistaLuxeAL Then
            GlassThicknessValid = True
        End If

        If IsTiltTurn AndAlso IsUltra Then
            GlassThicknessValid = True
        End If
        ' VB And binds tighter than Or, so this reads ((custom Or other shape) And a non-zero
        ' piece count) Or stand-alone glass. Stand-alone component-part glass enables the question
        ' whatever the piece count.
        If (IsCustomUnit Or IsOtherShape) And Not (UseNumOfPiecesofGlassOption = 0 Or tmpNumOfPiecesofGlass = "") Or IsStandAloneComponentPartsGlass Then
            GlassThicknessValid = True
        End If
        ' Heritage and Ultra exterior doors qualify, except for the "Craftsman" model, units with
        ' the new k door panels, and CGImyQ units with a "Fiberglass" sash.
        If IsExteriorDoor AndAlso (IsHeritage OrElse IsUltra) AndAlso tmpModel <> "Craftsman" AndAlso Not IsNewKDoorPanels AndAlso Not (UseCGImyQ AndAlso tmpSashMaterial = "Fiberglass") Then
            GlassThicknessValid = True
        End If
        If IsSlidingDoor AndAlso (IsUltra OrElse IsVistaLuxe OrElse IsHeritage) Then
            GlassThicknessValid = True
        End If
        If (IsSlidingDoorTransom Or IsSwingingDoorTransom) AndAlso (IsUltra OrElse IsVistaLuxe OrElse IsHeritage) Then
            GlassThicknessValid = True
        End If
        If IsSingleSliding OrElse IsDoubleSliding OrElse IsTripleSliding OrElse IsQuadSliding Then
            GlassThicknessValid = True
        End If
        If IsLatitude AndAlso Not IsExteriorDoor AndAlso Not IsSwingingDoorTransom AndAlso Not IsKlearVue Then
            GlassThicknessValid = True
        End If
        ' Windquest units qualify only for the listed hung, slider, sliding-door and
        ' casement/awning types, and only when Performance is exactly "Non-Impact".
        If IsWindquest AndAlso (IsSlidingDoor OrElse IsDoubleHung OrElse IsSingleHung OrElse IsSingleSlider OrElse IsDoubleHungStudio OrElse IsDoubleHungTransom OrElse IsSingleHungStudio OrElse IsSingleHungTransom OrElse IsCasement OrElse IsAwning OrElse IsCasementAwningPicture OrElse IsCasementAwningTransom) AndAlso tmpPerformance = "Non-Impact" Then
            GlassThicknessValid = True
        End If
        'Latitude
        If IsLatitude AndAlso tmpUnitType = "Frame Only" AndAlso (IsDoubleHung OrElse IsSingleHung OrElse IsDoubleHungBay OrElse IsSingleHungBay) Then
            GlassThicknessValid = True
        End If
        ' if not Complete Unit, Mull Kit and Not Sash only or Glass only then 
        ' Glass Thickness will only be valid if in a PartsKit or for StandAloneParts
        ' which has already been validated to true
        ' But If Latitude and Frame Only and Single or Double Hung
        If tmpUnitType <> "Complete Unit" AndAlso tmpUnitType <> "Mull Kit" _
            AndAlso tmpUnitType <> "Sash Only" AndAlso tmpUnitType <> "Glass Only" _
            AndAlso Not IsComponentPartsGlazingBead _
            AndAlso Not IsComponentPartsStopsNeedGlassOption _
            AndAlso Not IsCustomUnit _
            AndAlso Not IsOtherShape _
            AndAlso Not IsStandAloneComponentPartsGlass _
            AndAlso Not (IsLatitude AndAlso tmpUnitType = "Frame Only" AndAlso (IsDoubleHung OrElse IsSingleHung OrElse IsDoubleHungBay OrElse IsSingleHungBay)) _
            AndAlso Not (IsWindquest AndAlso (IsDoubleHung OrElse IsSingleHung OrElse IsSingleSlider) AndAlso tmpPerformance = "Non-Impact") _
            AndAlso Not ((IsDoubleHung OrElse IsSingleHung) AndAlso tmpUnitType = "Frame Only" AndAlso (tmpModel.Contains("Sterling") OrElse tmpModel = "Majesta")) Then
            GlassThicknessValid = False
        End If
        ' Hardware component parts turn the question on, except when they are the no-glass kind or
        ' the unit is Windquest.
        If IsComponentPartsHardware AndAlso Not IsComponentPartsHardwareNoGlass AndAlso Not IsWindquest Then
            GlassThicknessValid = True
        End If

        If IsLiftandSlide Then
            GlassThicknessValid = True
        End If

        'FOLDING DOOR
        If IsFoldingDoorOrWindow OrElse IsMultiSlide Then
            GlassThicknessValid = True
        End If

        ' Pivot doors qualify only as complete unit, sash only or glass only, and never for
        ' VistaLuxe AL.
        If (IsPivotDoor) AndAlso Not IsVistaLuxeAL AndAlso (tmpUnitType = "Complete Unit" OrElse tmpUnitType = "Sash Only" OrElse tmpUnitType = "Glass Only") Then
            GlassThicknessValid = True
        End If

        'New Series 4500 section.
        If Is4500 AndAlso (tmpUnitType = "Complete Unit" OrElse tmpUnitType = "Mull Kit" OrElse tmpUnitType = "Sash Only" OrElse tmpUnitType = "Glass Only") AndAlso (PTACLouver = "No" OrElse PTACLouver = "") Then
            GlassThicknessValid = True
        End If

        ' Fixed 4500 units qualify as "Frame Only" only when RunFentechBOM is also true.
        If Is4500Fixed AndAlso tmpUnitType = "Frame Only" And RunFentechBOM Then
            GlassThicknessValid = True
        End If

        If IsVistaLuxe AndAlso (tmpUnitType = "Complete Unit" OrElse tmpUnitType = "Mull Kit" OrElse tmpUnitType = "Sash Only" OrElse tmpUnitType = "Glass Only" OrElse IsComponentPartsGlazingBead) Then
            GlassThicknessValid = True
        End If

        'VistaLuxe Magnum
        If IsMiteredCornerWithoutPost AndAlso (tmpUnitType = "Complete Unit" OrElse tmpUnitType = "Mull Kit" OrElse tmpUnitType = "Sash Only" OrElse tmpUnitType = "Glass Only" OrElse tmpUnitType = "Component Part Kit") Then
            GlassThicknessValid = True
        End If
        ' Turns the question off for VistaLuxe corner sections with a 1 3/4" panel, even after the
        ' mitered-corner rule above. The Forgent, custom panel style and direct-set rules below
        ' can still turn it back on.
        If IsVistaLuxe AndAlso IsCornerSection AndAlso tmpPanelThickness = "1 3/4""" Then
            GlassThicknessValid = False
        End If
        '' forgent specs
        If IsForgent AndAlso (tmpUnitType = "Complete Unit" OrElse tmpUnitType = "Mull Kit" OrElse tmpUnitType = "Sash Only" OrElse tmpUnitType = "Glass Only" OrElse tmpUnitType = "Frame Only") Then
            GlassThicknessValid = True
        End If
        ' Applies to any product. This panel style also forces the "SingleDoubleTriple" key later
        ' on.
        If tmpPanelStyle = "Custom Panel Style w/ Glass" Then
            GlassThicknessValid = True
        End If
        '' direct set frame only
        If (IsUltra OrElse IsHeritage OrElse IsClassic) AndAlso tmpUnitType = "Frame Only" AndAlso IsDirectSet Then
            GlassThicknessValid = True
        End If
        ' Picks the thickness key. In the ElseIf chain the first match wins. The standalone Ifs
        ' after the chain then overwrite the key in order, so the last matching one decides.
        If GlassThicknessValid Then
            ' limit GT8 to prodcts that use it
            If IsMiteredCornerWithoutPost Then
                ValidThickness = "Specify"
                ' Double Validations                
            ElseIf IsSingleSliding OrElse _
                IsDoubleSliding OrElse _
                IsTripleSliding OrElse _
                IsQuadSliding Then
                ValidThickness = "DoubleTriple"
            ElseIf IsVivante OrElse _
                IsVistaLuxeAL OrElse _
                tmpGlass = "VistaLuxe AL" Then
                ValidThickness = "DoubleTriple"
            ElseIf tmpModel.Contains("EP Crank Out") Or _
                tmpModel.Contains("XL Crank Out") Or _
                tmpModel.Contains("EP Push Out") Or _
                tmpModel.Contains("XL Push Out") Then
                ValidThickness = "GT6"
                ' GT 8 
            ElseIf (IsHeritage Or IsUltra) And _
                    (tmpModel.Contains("Crank Out") Or _
                    tmpModel.Contains("Push Out") Or _
                    IsInswingCasement Or _
                    IsInswingFrenchCasement) Then
                ValidThickness = "GT8"
            ElseIf IsTiltTurn AndAlso IsUltra Then
                ValidThickness = "DoubleTriple"
            ElseIf IsVistaLuxe And _
                    ((IsCasementProduct Or IsVistaLuxeDirectSet) And _
                    (tmpFrameType = "" Or tmpFrameType = "Accent Plus" Or _
                        tmpFrameType = "Accent 2.0" Or tmpFrameType = "Flush") Or _
                    (IsDoor And tmpPanelThickness = "2 1/8""" And _
                        tmpSideliteOperation.Contains("Direct Set"))) Then
                ValidThickness = "DoubleTriple"
            ElseIf IsVistaLuxe And _
                   (IsCasementProduct Or _
                    IsVistaLuxeDirectSet Or _
                   (IsDoor And tmpSideliteOperation.Contains("Direct Set"))) Then
                ValidThickness = "Double"
            ElseIf IsVistaLuxe AndAlso _
                    ((IsDoor OrElse IsSwingingDoorTransom) AndAlso _
                    (tmpPanelThickness = "2 1/8""" OrElse _
                     tmpPanelThickness = "2 1/4""" AndAlso IsComplementaryProducts) OrElse _
                     (IsMultiSlide OrElse IsFoldingDoorOrWindow OrElse _
               IsSlidingDoor OrElse IsSlidingDoorTransom) AndAlso tmpPanelThickness = "2 1/4""") Then
                ValidThickness = "DoubleTriple"
            ElseIf IsVistaLuxe AndAlso _
                   Not (IsSlidingDoor OrElse _
               IsSlidingDoorTransom AndAlso tmpPanelThickness = "2 1/4""" OrElse _
               IsPivotDoor) Then
                ValidThickness = "Double"
            ElseIf IsCustomUnit OrElse IsOtherShape OrElse IsStandAloneComponentPartsGlass Then

                ValidThickness = "SingleDoubleTriple"
            ElseIf IsFSCExteriorDoor Then
                ValidThickness = "Double"

            ElseIf (IsExteriorDoor OrElse IsFoldingDoorOrWindow OrElse _
                IsMultiSlide OrElse IsSlidingDoorTransom OrElse _
                IsSwingingDoorTransom) AndAlso tmpPanelThickness = "1 3/4""" _
                AndAlso (IsHeritage OrElse IsUltra) AndAlso _
                Not (tmpModel = "Craftsman") OrElse _
                IsFSCSlidingDoorTransom OrElse IsFSCSwingingDoorTransom Then
                ValidThickness = "GT8"
            ElseIf Not (IsLatitude) AndAlso Not (IsWindquest) Then
                ValidThickness = "GT1"
            ElseIf Not (IsLatitude) And Not ((IsSlidingDoor Or IsDoubleHung Or IsSingleHung Or IsSingleSlider Or IsDoubleHungStudio Or IsDoubleHungTransom Or IsSingleHungStudio Or IsSingleHungTransom Or IsCasement Or IsAwning Or IsCasementAwningTransom Or IsCasementAwningPicture) And tmpPerformance = "Non-Impact") Or tmpPerformance.Contains("Energy Performance") Then
                ValidThickness = "Triple"
            ElseIf IsLatitude OrElse ((IsSlidingDoor OrElse IsDoubleHung OrElse _
                        IsSingleHung OrElse IsSingleSlider OrElse _
                        IsDoubleHungStudio OrElse IsDoubleHungTransom OrElse _
                        IsSingleHungStudio OrElse IsSingleHungTransom OrElse IsCasement OrElse _
                        IsAwning OrElse IsCasementAwningPicture OrElse _
                        IsCasementAwningTransom) AndAlso tmpPerformance = "Non-Impact") Then
                ValidThickness = "DoubleTriple"
            End If

            'Latitude exception.
            If IsLatitude Then
                If IsSingleSlider OrElse IsPictureSlider _
                    OrElse (IsSingleHungStudio OrElse IsSingleHungTransom) _
                        AndAlso (IsRectangle OrElse IsGeometric) Then
                    ValidThickness = "SingleDoubleTriple"
                    li.Add("Single Glazed")
                End If
            End If

            ' From here on, each matching rule overwrites the key. For example, a 4500 unit of
            ' type "Glass Only" gets "DoubleTriple" at 354 and then "SingleDoubleTriple" at 358. A
            ' pocket window always ends with "Double" because its rule comes last.
            If IsLiftandSlide Then
                ValidThickness = "DoubleTriple"
            End If
            If Is4500 Then
                ValidThickness = "DoubleTriple"
            End If

            ' "Glass Only" units and the custom panel style with glass always open up all three
            ' glazing levels, unless a later rule overwrites the key.
            If tmpUnitType = "Glass Only" Or tmpPanelStyle = "Custom Panel Style w/ Glass" Then
                ValidThickness = "SingleDoubleTriple"
            End If

            If IsForgent OrElse IsFSCSlidingDoor Then
                ValidThickness = "DoubleTriple"
            End If
            ' The same direct-set frame-only rule that enabled the question now limits it to
            ' "SingleDouble", replacing any key set above.
            If (IsUltra OrElse IsHeritage OrElse IsClassic) AndAlso tmpUnitType = "Frame Only" AndAlso IsDirectSet Then
                ValidThickness = "SingleDouble"
            End If

            ' Gives GT8 to Heritage and Ultra Traditional and Old World Classic hung-style units,
            ' sash kits, and swinging transoms with a 1 3/4" panel. This overrides the earlier
            ' direct-set and Forgent results.
            If (IsUltra Or IsHeritage) And (tmpModel.Contains("Traditional") Or _
                tmpModel = "Old World Classic") And _
                    (IsDoubleHung Or IsSingleHung Or _
                     IsSashKit Or IsDoubleSingleHungStudio Or _
                     IsDoubleHungTransom Or IsSingleHungTransom Or _
                     IsDoubleHungBay Or _
                     IsSingleHungBay Or (IsSwingingDoorTransom And tmpPanelThickness = "1 3/4""")) Then
                ValidThickness = "GT8"
            End If

            If IsPocketWindow Then
                ValidThickness = "Double"
            End If
        Else
            'hide glass thickness question if glass not visible at all
            GlassThickness.HideAllAnswers()
        End If

        tmpAnswerValid = ""

        ' All answers are hidden first, so only those that table "250" confirms for the chosen key
        ' become visible again. An answer with no matching entry stays hidden.
        If ValidThickness <> "" Then
            'Hide all options
            GlassThickness.HideAllAnswers()

            For Each GT As Answer In GlassThickness.Answers
                ' Looked up by thickness key and answer backend name.
                tmpAnswerValid = CommonConstants.PK_LookupAttribute(tmpWindow, "250", ValidThickness, GT.BackendName, "-")
                If tmpAnswerValid = "True" Then
                    GT.Visible = True
                End If
            Next
        End If

        ' Collects the glass sub-units of the top-level window. Only the first two entries are
        ' used, for size checks.
        oWindow = New WindowList

        For Each tmpGlassWindow In CommonConstants.FindSubUnits(tmpWindow, "Glass")
            oWindow.Add(tmpGlassWindow)
        Next

        ' The defaults of 1 keep every size test below far under its limits (1 x 1 / 144 is well
        ' under 20). A unit without glass sub-units therefore never loses "Triple Glazed" on size.
        tmpLength = 1
        tmpWidth = 1
        tmpGlazingHeight = 1
        tmpGlazingWidth = 1
        valid = True
        LargeGlassValid = True
        If oWindow.Count > 0 Then
            ' The first sub-unit's Width goes into tmpLength and its Height into tmpWidth. The
            ' second sub-unit supplies tmpGlazingWidth from its Height and tmpGlazingHeight from
            ' its Width.
            tmpLength = oWindow(0).Width
            tmpWidth = oWindow(0).Height
        End If
        If oWindow.Count > 1 Then
            tmpGlazingWidth = oWindow(1).Height
        End If
        If oWindow.Count > 1 Then
            tmpGlazingHeight = oWindow(1).Width
        End If

        'Latitude OneWide/Double Hung Exception
        tmpSize = ""
        Dim IsOneWide, IsFourWide As Boolean
        IsOneWide = CSSharedFunctions.CC_IsOneWide(tmpWindow)
        IsFourWide = CSSharedFunctions.CC_IsFourWide(tmpWindow)
        ' Only used to look up a size key for sliding doors. That key matters only for the
        ' wide-stile exemption at 458.
        tmpNominalSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(tmpWindow, "Unit", "Nominal Size", False, "")
        'Latitude One Wide Sizes.
        If IsSlidingDoor And Not (IsVinyl) And Not (tmpNominalSize = "Oversized") Then
            If Not (IsFourWide) And Not IsOneWide Then
                'OW OVS
                tmpSize = CommonConstants.PK_LookupAttribute(tmpWindow, "197", tmpNominalSize, "-", "-")
            ElseIf IsFourWide Then
                tmpSize = CommonConstants.PK_LookupAttribute(tmpWindow, "198", tmpNominalSize, "-", "-")
            End If
        End If

        ' Runs only when ParentCommon is set. With mixed And/Or the test reads (Latitude, Sterling
        ' model, or a door-family unit that is Ultra, Heritage or VistaLuxe) Or (sliding door,
        ' double hung, single hung or single slider with "Non-Impact" performance).
        If Not tmpWindow.ParentCommon Is Nothing AndAlso ((IsLatitude Or _
            tmpModel.Contains("Sterling") Or _
                ((IsSlidingDoor Or IsSlidingDoorTransom Or IsExteriorDoor Or _
            IsSwingingDoorTransom Or IsFoldingDoorOrWindow Or IsMultiSlide) And _
                (IsUltra Or IsHeritage Or IsVistaLuxe))) Or _
                (IsSlidingDoor Or IsDoubleHung Or IsSingleHung Or IsSingleSlider) And tmpPerformance = "Non-Impact") Then
            ' Hung units fail when either pane's product of dimensions, divided by 144, is over
            ' 20, or when any side is over 84. For example, 48 by 72 gives 3456 / 144 = 24, which
            ' is over 20, so valid becomes false.
            If (IsDoubleHung Or IsSingleHung Or IsDoubleHungBay Or _
                        IsSingleHungBay) AndAlso (tmpLength * tmpWidth / 144 > 20 Or _
                               tmpLength * tmpGlazingWidth / 144 > 20 Or _
                               tmpLength > 84 Or tmpWidth > 84 Or tmpGlazingWidth > 84) Then
                valid = False
            End If
            ' Triple and picture sliders apply the same limits, but pair the second sub-unit's
            ' tmpGlazingHeight with tmpWidth.
            If (IsTripleSlider Or IsPictureSlider) AndAlso (tmpLength * tmpWidth / 144 > 20 Or _
                            tmpGlazingHeight * tmpWidth / 144 > 20 Or _
                            tmpLength > 84 Or tmpGlazingHeight > 84 Or tmpWidth > 84) Then
                valid = False
            End If

            If tmpPanelThickness = "1 3/4""" Then
                ' And binds before Or, so this reads area over 20 Or ((a side over 84) And Not
                ' (size "2-9x8-0" with wide stiles)). The exemption only waives the 84 limit. For
                ' example, 33 by 96 still fails, because 3168 / 144 = 22.
                If tmpLength * tmpWidth / 144 > 20 Or (tmpLength > 84 Or tmpWidth > 84) And Not (tmpSize = "2-9x8-0" And IsWideStiles) Then
                    valid = False
                End If
            ElseIf tmpPanelThickness = "2 1/4""" Or tmpPanelThickness = "2 1/8""" Then
                ' Thicker panels only face a larger area limit and no side limit. For example, 60
                ' by 150 gives 9000 / 144 = 62.5, which is over 60, so LargeGlassValid becomes
                ' false.
                If tmpLength * tmpWidth / 144 > 60 Then
                    LargeGlassValid = False
                End If
            End If
            ' Any product not named in the earlier size rules gets the generic limits: area over
            ' 20 or a side over 84.
            If Not (IsDoubleHung Or IsSingleHung Or IsTripleSlider Or _
                        IsPictureSlider Or IsDoubleHungBay Or _
                        IsSingleHungBay Or IsSlidingDoor Or _
                        IsMultiSlide Or IsExteriorDoor Or IsFoldingDoorOrWindow _
                        Or IsSwingingDoorTransom Or IsSlidingDoorTransom) AndAlso _
               (tmpLength * tmpWidth / 144 > 20 Or _
               tmpLength > 84 Or tmpWidth > 84) Then
                valid = False
            End If

            ' Both flags can only hide "Triple Glazed", and only when that answer exists and is
            ' visible. Nothing in this routine shows it again afterwards.
            If Not valid And (Not GlassThickness.Answers("Triple Glazed") Is Nothing AndAlso _
                GlassThickness.Answers("Triple Glazed").Visible) Then
                GlassThickness.Answers("Triple Glazed").Visible = False
            End If
            If Not LargeGlassValid And (Not GlassThickness.Answers("Triple Glazed") Is Nothing AndAlso _
                GlassThickness.Answers("Triple Glazed").Visible) Then
                GlassThickness.Answers("Triple Glazed").Visible = False
            End If
        End If

        'TILT TURN LOOSE SCREEN EXCEPTION
        If IsForgent And Not IsComponentPartsPDLKit _
        And Not IsComponentPartsGlazingBead _
        And Not IsLooseScreen Then
            GlassThickness.Answers.SetVisible(True, "Offset/STC")
        End If
        ' For custom or other-shape units with a piece count of 0, the whole question is hidden,
        ' not just its answers.
        If (IsCustomUnit Or IsOtherShape) And UseNumOfPiecesofGlassOption = 0 AndAlso Not GlassThickness Is Nothing Then
            GlassThickness.Visible = False
        End If

        '[QA Translation] Glass Framing Options restriction
        If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 6) Then
            ' The outer panel test means this block only acts on swinging or sliding door transoms
            ' with a 2 1/4" panel on Heritage, Ultra or VistaLuxe units.
            If (IsHeritage Or IsUltra Or (IsVistaLuxe And tmpPanelThickness = "2 1/4""")) _
                And (IsSwingingDoorTransom Or IsSlidingDoorTransom) _
                And tmpPanelThickness = "2 1/4""" Then
                If Not SourceWindow.QuestionGroups("Glass") Is Nothing Then
                    Dim oGlass As Question = SourceWindow.QuestionGroups("Glass").Questions("Glass")
                    If Not oGlass Is Nothing Then
                        If Not oGlass.CurrentAnswer Is Nothing Then
                            ' The exact "Single Glazed" match is tested before the Contains tests.
                            ' A name matching both "No Glass" and "Insulated" is treated as "No
                            ' Glass".
                            If oGlass.CurrentAnswerBackendName = "Single Glazed" Then
                                If Not GlassThickness.Answers("Single Glazed") Is Nothing Then
                                    If GlassThickness.Answers("Single Glazed").Visible = True Then
                                        GlassThickness.CurrentAnswer = GlassThickness.Answers("Single Glazed")
                                        GlassThickness.AnsweredBy = AnsweredBy.UserInput
                                    End If
                                End If
                            ElseIf oGlass.CurrentAnswerBackendName.Contains("No Glass") Then
                                If Not GlassThickness.Answers("No Glass") Is Nothing Then
                                    If GlassThickness.Answers("No Glass").Visible = True Then
                                        GlassThickness.CurrentAnswer = GlassThickness.Answers("No Glass")
                                        GlassThickness.AnsweredBy = AnsweredBy.UserInput
                                    End If
                                End If
                            ElseIf oGlass.CurrentAnswerBackendName.Contains("Insulated") Then
                                If Not GlassThickness.Answers("Double Glazed") Is Nothing Then
                                    If GlassThickness.Answers("Double Glazed").Visible = True Then
                                        GlassThickness.CurrentAnswer = GlassThickness.Answers("Double Glazed")
                                        GlassThickness.AnsweredBy = AnsweredBy.UserInput
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        '[QA Translation] glass thickness follows the Glass selection
        If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 50) Then
            ' Reads (Heritage Or Ultra) AndAlso ((Sterling, Traditional or Old World Classic model
            ' And a hung-style product or a 1 3/4" swinging transom) Or (a Crank Out or Push Out
            ' model, an inswing casement, or any door, transom, folding or multi-slide unit)).
            If (IsHeritage Or IsUltra) AndAlso _
            ((tmpModel.Contains("Sterling") Or tmpModel.Contains("Traditional") Or tmpModel = "Old World Classic") _
            And (IsDoubleHung Or IsSingleHung Or IsSashKit Or IsPocketWindow Or IsDoubleSingleHungStudio Or IsDoubleSingleHungTransom Or _
            IsDoubleHungBay Or IsSingleHungBay Or (IsSwingingDoorTransom And tmpPanelThickness = "1 3/4""")) _
            Or (tmpModel.Contains("Crank Out") Or _
                    tmpModel.Contains("Push Out") Or _
                    IsInswingCasement Or _
                    IsInswingFrenchCasement Or IsExteriorDoor Or IsSwingingDoorTransom Or IsFoldingDoorOrWindow Or IsMultiSlide Or IsSlidingDoorTransom)) Then
                If Not SourceWindow.QuestionGroups("Glass") Is Nothing Then
                    Dim oGlass As Question = SourceWindow.QuestionGroups("Glass").Questions("Glass")
                    If Not oGlass Is Nothing Then
                        If Not oGlass.CurrentAnswer Is Nothing Then
                            If oGlass.CurrentAnswerBackendName = "Single Glazed" Then
                                If Not GlassThickness.Answers("Single Glazed") Is Nothing Then
                                    If GlassThickness.Answers("Single Glazed").Visible = True Then
                                        GlassThickness.CurrentAnswer = GlassThickness.Answers("Single Glazed")
                                        GlassThickness.AnsweredBy = AnsweredBy.UserInput
                                    End If
                                End If
                            ElseIf oGlass.CurrentAnswerBackendName.Contains("No Glass - Open for Insulated") Then
                                If Not GlassThickness.Answers("No Glass") Is Nothing Then
                                    If GlassThickness.Answers("No Glass").Visible = True Then
                                        GlassThickness.CurrentAnswer = GlassThickness.Answers("No Glass")
                                        GlassThickness.AnsweredBy = AnsweredBy.UserInput
                                    End If
                                End If
                            ElseIf oGlass.CurrentAnswerBackendName.Contains("No Glass - Open for Single Glazed") Then
                                If Not GlassThickness.Answers("No Glass") Is Nothing Then
                                    If GlassThickness.Answers("No Glass").Visible = True Then
                                        GlassThickness.CurrentAnswer = GlassThickness.Answers("No Glass")
                                        GlassThickness.AnsweredBy = AnsweredBy.UserInput
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        End If

        'Check each viable answer to see if there are mutually exclusive restrictions on multiple variables...

        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, GlassThickness, li)

        ' Runs only after visibility and any copied answer are final, so it checks the question in
        ' its final state.
        ValidateCurrentQuestion(GlassThickness, SourceWindow)


        ' Mitered and boxed-post corner units get this question's state synced across the corner
        ' under the "Glass" group, after all visibility changes.
        If IsMiteredCorner Or IsBoxedCornerPost Then
            SyncCornerUnitQA(SourceWindow, "Glass", GlassThickness.BackendName)
        End If

    End Sub

End Class
