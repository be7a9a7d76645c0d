' Decides which production-era answers the Vintage question may offer for one window unit.
' FilterVintage reads the unit's answers and product flags from the source window and decides
' whether filtering applies at all. It then picks one vintage code through a long ordered decision
' tree and uses that code to look up a START and END date for each Vintage answer. Every answer is
' hidden, and only those whose range covers the production month and year, or today's date when
' those questions cannot be used, are shown again. The method may then offer Undecided, gathers
' the visible answer names for Ultra hung complete units, and always ends by handing Vintage and
' that list to validation.
Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Picks one vintage code from the product line, unit type, model and hardware, then shows
    ''' only the Vintage answers whose START/END range covers the unit's production month and
    ''' year. Vintage is left untouched when no filter applies or no branch sets a code. This
    ''' method only reads sQNumberPanels.
    ''' </summary>
    Private Sub FilterVintage(ByVal SourceWindow As AWindow, ByRef Vintage As Question, ByVal MonthProduced As Question, ByVal YearProduced As Question, ByRef sQNumberPanels As Single)
        ' Returning here also skips the validation at the end, so a missing Vintage question
        ' is never validated.
        If Vintage Is Nothing Then Return

        ' Every product and unit-family flag is computed once, before any branching. The decision
        ' tree below only reads these values and never recomputes them. Several flags can be true
        ' at the same time, so the order of the ElseIf tests, not the flags alone, decides which
        ' code a unit gets.
        Dim is4500, isAnyVenting, isAwning, isCasement, isCasementAwningPicture, isCasementAwningTransom, isCasementBay, isCasementBow, isClassic,
        isDoubleHung, isDoubleHungBay, isDoubleSingleHungStudio, isDoubleSingleHungTransom, isDoubleSlider, isDoubleSliding, isExteriorDoor, isFieldService,
        isFoldingDoor, isFoldingWindow, isForgent, isForgent2, isFrenchCasement, isHeritage, isLatitude, isMultiSlide, isOneWide, isPocketWindow,
        isQuadSliding, isRadiusHead, isSashKit, isSingleHung, isSingleHungBay, isSingleSlider, isSingleSliding, isSlidingDoor, isSlidingDoorTransom,
        isSwingingDoorTransom, isTripleSlider, isTripleSliding, isUltra, isUserOnDevServer, isUserOnTestServer, isVistaLuxe, isVistaLuxeAL,
        isVistaLuxeWoodCore, isVivante, isWindquest, applyVintageFilter As Boolean

        ' These strings hold the unit's answers as read from the window, and the branches compare
        ' them by exact text or by Contains. doorSill, sashMaterial and panelStyle are read only
        ' inside the exterior door branch, so they stay unset on every other path.
        Dim ssType, wsInProgress, doorHandleType, doorHardware, sillfromut, frameThickness, hinging, modelName, operation, panelThickness, producedAt As String
        ' frameProfile is either an empty string or the Profile question's current text. The
        ' Select Case blocks compare it against fixed profile names, and an unmatched value simply
        ' leaves the code as it was.
        Dim frameProfile As Object
        Dim replacementPartType, replacementItem, screenType, stationaryPanels, wodType, windowHardware As String
        ' A new list is made on each call. It is passed to ValidateInternalAnswers at the end
        ' whether or not anything was added to it.
        Dim visCol As New List(Of String)
        Dim propersillIO, selUnitType, selPartType, vintageCode As String
        Dim exceptionGettingDim As Boolean
        Dim _dim As Dimension
        Dim csshdimval, csswdimval, panelStyle, sashMaterial, doorSill As String
        ' currentMonth and currentYear are Single because they receive the FloatValue of the
        ' matching production answers. The START and END bounds they are compared with are parsed
        ' into Singles as well.
        Dim currentMonth, currentYear As Single
        Dim monthProducedValue, yearProducedValue As String
        Dim monthAnswer, yearAnswer, vintageAnswer As Answer
        Dim endMonth, endYear, startMonth, startYear As Single
        Dim endDate, startDate As String
        Dim visibleAnswer As Answer

        producedAt = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Production", True)           'Historical/Current
        ' wodType keeps the raw Unit Type answer. Most branches switch to selUnitType, which field
        ' service can replace, but the trigger tests and the hung-window and transom blocks
        ' compare wodType directly.
        wodType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        replacementItem = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Item", True)
        ssType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part Type", True)
        replacementPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Component Part Type", True)
        modelName = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        screenType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True)
        hinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
        operation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
        panelThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Thickness", True)
        frameThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Thickness", True)
        stationaryPanels = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stationary Panels", True)
        doorHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True)
        doorHandleType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Handle Type", True)
        windowHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Hardware", True)
        ' sillfromut is only ever tested with Contains for Inswing or Outswing, so any text that
        ' holds either word counts as that swing direction.
        sillfromut = CSSharedFunctions.CustomString("GetFloorSillFromWindowOrWrap", Nothing, SourceWindow)

        '======New UI for Window Floor Sill
        If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 36) Then
            propersillIO = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Window Floor Sill", False)
            ' The new floor sill answer replaces the older value only when it names a swing
            ' direction the older value lacks. Otherwise the older value is kept.
            If (propersillIO.Contains("Inswing") AndAlso Not sillfromut.Contains("Inswing")) OrElse
                (propersillIO.Contains("Outswing") AndAlso Not sillfromut.Contains("Outswing")) Then
                sillfromut = propersillIO
            End If
        End If 'Else: leave the original value of sillfromut unchanged.

        ' Each trigger branch below only sets this flag to True. Without this reset, a unit that
        ' matches none of them would depend on the variable's default value.
        applyVintageFilter = False
        isLatitude = CSSharedFunctions.CC_IsLatitude(SourceWindow)
        isWindquest = CSSharedFunctions.CC_IsWindquest(SourceWindow)
        isForgent = CSSharedFunctions.CC_IsForgent(SourceWindow)
        isForgent2 = CSSharedFunctions.CC_IsForgent2_0(SourceWindow)
        isHeritage = CSSharedFunctions.CC_IsHeritage(SourceWindow)
        isClassic = CSSharedFunctions.CC_IsClassic(SourceWindow)
        isUltra = CSSharedFunctions.CC_IsUltra(SourceWindow)
        is4500 = CSSharedFunctions.CC_Is4500(SourceWindow)
        isVistaLuxe = CSSharedFunctions.CC_IsVistaLuxe(SourceWindow)
        isVivante = CSSharedFunctions.CC_IsVivante(SourceWindow)
        isVistaLuxeWoodCore = CSSharedFunctions.CC_IsVistaLuxeWoodCore(SourceWindow)
        isVistaLuxeAL = CSSharedFunctions.CC_IsVistaLuxeAL(SourceWindow)
        isRadiusHead = CSSharedFunctions.CC_IsRadiusHead(SourceWindow)
        isFieldService = CSSharedFunctions.CC_IsFieldService(SourceWindow)
        isCasement = CSSharedFunctions.CC_IsCasement(SourceWindow)
        isAwning = CSSharedFunctions.CC_IsAwning(SourceWindow)
        isFrenchCasement = CSSharedFunctions.CC_IsFrenchCasement(SourceWindow)
        isCasementAwningPicture = CSSharedFunctions.CC_IsCasementAwningPicture(SourceWindow)
        isCasementAwningTransom = CSSharedFunctions.CC_IsCasementAwningTransom(SourceWindow)
        isCasementBay = CSSharedFunctions.CC_IsCasementBay(SourceWindow)
        isCasementBow = CSSharedFunctions.CC_IsCasementBow(SourceWindow)
        isDoubleHung = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
        isSingleHung = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
        isDoubleHungBay = CSSharedFunctions.CC_IsDoubleHungBay(SourceWindow)
        isSingleHungBay = CSSharedFunctions.CC_IsSingleHungBay(SourceWindow)
        isDoubleSingleHungStudio = CSSharedFunctions.CC_IsDoubleSingleHungStudio(SourceWindow)
        isDoubleSingleHungTransom = CSSharedFunctions.CC_IsDoubleSingleHungTransom(SourceWindow)
        isPocketWindow = CSSharedFunctions.CC_IsPocketWindow(SourceWindow)
        isSashKit = CSSharedFunctions.CC_IsSashKit(SourceWindow)
        isSingleSlider = CSSharedFunctions.CC_IsSingleSlider(SourceWindow)
        isDoubleSlider = CSSharedFunctions.CC_IsDoubleSlider(SourceWindow)
        isTripleSlider = CSSharedFunctions.CC_IsTripleSlider(SourceWindow)
        isSingleSliding = CSSharedFunctions.CC_IsSingleSliding(SourceWindow)
        isDoubleSliding = CSSharedFunctions.CC_IsDoubleSliding(SourceWindow)
        isTripleSliding = CSSharedFunctions.CC_IsTripleSliding(SourceWindow)
        isQuadSliding = CSSharedFunctions.CC_IsQuadSliding(SourceWindow)
        isSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
        isSlidingDoorTransom = CSSharedFunctions.CC_IsSlidingDoorTransom(SourceWindow)
        isAnyVenting = CSSharedFunctions.CC_IsAnyCSAWVenting(SourceWindow)
        isFoldingDoor = CSSharedFunctions.CC_IsFoldingDoor(SourceWindow)
        isFoldingWindow = CSSharedFunctions.CC_IsFoldingWindow(SourceWindow)
        isMultiSlide = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
        isExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
        isSwingingDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(SourceWindow)
        ' The two server flags act twice: they let the first VistaLuxe door trigger fire, and near
        ' the end they stop one fixed answer from being hidden for VLVNT codes.
        isUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        isUserOnTestServer = CSSharedFunctions.CC_IsUserOnTestServer(SourceWindow)
        ' isOneWide is read only by the folding door and folding window branches.
        isOneWide = CSSharedFunctions.CC_IsOneWide(SourceWindow)

        ' An empty default makes every Select Case on the profile fall through when the
        ' Profile question is hidden.
        frameProfile = ""
        ' The AndAlso chain stops at the first level that is missing, so the deeper indexers run
        ' only after the group and then the question have been found. CurrentStringValue is read
        ' only when the question is visible.
        If SourceWindow.QuestionGroups("Unit") IsNot Nothing AndAlso SourceWindow.QuestionGroups("Unit").Questions("Profile") IsNot Nothing AndAlso SourceWindow.QuestionGroups("Unit").Questions("Profile").Visible Then
            frameProfile = SourceWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString
        End If
        wsInProgress = ""

        ' The first matching branch decides. Historical production always filters. The
        ' remaining branches decide only for current production.
        If producedAt = "Historical" Then
            applyVintageFilter = True
        ElseIf isUltra And (isDoubleHung Or isSingleHung Or isDoubleSingleHungStudio Or isDoubleHungBay Or isSingleHungBay) Then
            If wodType = "Complete Unit" Or
                wodType = "Mull Kit" Or
                wodType = "Frame Only" Or
                wodType = "Screen Only" Then
                applyVintageFilter = True
            End If
        ElseIf isVistaLuxe AndAlso (isExteriorDoor OrElse isSwingingDoorTransom OrElse sillfromut.Contains("Inswing") OrElse sillfromut.Contains("Outswing")) AndAlso
            (isUserOnDevServer Or isUserOnTestServer) Then
            applyVintageFilter = True
        ElseIf isVistaLuxe And (isExteriorDoor And operation = "Inswing" Or sillfromut.Contains("Inswing")) Then
            applyVintageFilter = True
        ElseIf (isUltra Or isVistaLuxe) And (isSlidingDoorTransom Or isSwingingDoorTransom) Then
            If wodType = "Complete Unit" Or
                wodType = "Mull Kit" Or
                wodType = "Frame Only" Then
                Select Case frameProfile
                    Case "USPSS", "URSPSS", "UMDSS", "URMDSS", "VLSPSS", "VLRSPSS"
                        applyVintageFilter = True
                End Select
            End If
        ElseIf (isUltra Or isHeritage Or isVistaLuxe) And isSlidingDoor And sQNumberPanels = 4 And frameThickness = "1 3/4""" Then
            applyVintageFilter = True
        End If

        ' When no filter applies, visCol stays empty and Vintage is validated as it stands.
        If applyVintageFilter Then
            ' NONE means no range filtering. Every path below that assigns nothing leaves
            ' Vintage's answers as they were.
            vintageCode = "NONE"
            ' By default the unit and part type come straight from the normal Unit questions.
            selUnitType = wodType
            selPartType = ssType
            ' Field service orders take unit and part type from the replacement questions
            ' instead of the normal unit questions.
            If isFieldService Then
                selUnitType = replacementItem
                selPartType = replacementPartType
            End If
            ' This reads as (no unit type) or (Component Part Kit with no part type). Either
            ' case returns before validation.
            If selUnitType = "" Or selUnitType = "Component Part Kit" And selPartType = "" Then
                Return
            End If

            ' Product-line flags are tested in this order, and the first true one wins. A unit
            ' reporting more than one line is coded by the earliest.
            If isLatitude Then
                ' The slider test comes first and ignores the unit type, so every Latitude double
                ' or triple slider gets LSVNT1 whatever part is ordered.
                If isDoubleSlider Or isTripleSlider Then
                    vintageCode = "LSVNT1"
                ElseIf selUnitType = "Sash Only" And (isDoubleHung Or isSingleHung) Then
                    vintageCode = "LSVNT2"
                ElseIf selUnitType = "Screen Only" And modelName = "Replacement : 3 1/4"" Frame" And screenType = "Full Screen" And isDoubleHung Then
                    vintageCode = "LSVNT3"
                ElseIf (selUnitType = "Frame Only" Or selUnitType = "Sash Only") And (isCasement Or isAwning Or isCasementBay Or isCasementBow) And isAnyVenting Then
                    vintageCode = "LSVNT4"
                Else
                    vintageCode = "LSVNTX"
                End If
            ElseIf isWindquest Then
                ' Windquest also always assigns a code through its Else, so its units never keep
                ' NONE here.
                If selUnitType = "Sash Only" And (isDoubleHung Or isSingleHung) Then
                    vintageCode = "WSVNT1"
                ElseIf (selUnitType = "Frame Only" Or selUnitType = "Sash Only") And (isCasement Or isAwning Or isCasementBay Or isCasementBow) And isAnyVenting Then
                    vintageCode = "WSVNT2"
                ElseIf selUnitType = "Frame Only" And (isSingleHung Or isSingleSlider) Or selUnitType = "Sash Only" And isSingleSlider Then
                    vintageCode = "WSVNT3"
                Else
                    vintageCode = "WSVNTX"
                End If
            ElseIf is4500 Then
                ' Every 4500 unit gets the same code, with no test on its unit or part type.
                vintageCode = "45VNTX"
            ElseIf isForgent Then
                ' Not hinging = "S" accepts any other hinging value, including an empty one.
                ' Because awning frames and sashes are caught here first, the Glastra test that
                ' follows is reached for those units only inside this block.
                If isAwning And (selUnitType = "Frame Only" Or selUnitType = "Sash Only") And Not hinging = "S" Then
                    If modelName = "Glastra" And selUnitType = "Sash Only" Then
                        vintageCode = "FRVNT3"
                    Else
                        vintageCode = "FRVNT4"
                    End If
                ElseIf modelName = "Glastra" AndAlso (isCasement Or isAwning) And selUnitType = "Sash Only" And Not hinging = "S" Then
                    vintageCode = "FGCSMT"
                ElseIf (isCasement Or isAwning) And (selUnitType = "Frame Only" Or selUnitType = "Sash Only") And Not hinging = "S" Then
                    vintageCode = "FRVNT1"
                ElseIf isForgent2 Then
                    vintageCode = "FRVNT2"
                Else
                    vintageCode = "FRVNTX"
                End If
            ElseIf isVivante Then
                ' Vivante and VistaLuxe AL each get one fixed code for any unit type.
                vintageCode = "VVVNTX"
            ElseIf isVistaLuxeAL Then
                vintageCode = "VLALVNTX"
            ElseIf isHeritage Or isClassic Or isUltra Then
                If isCasement Or isAwning Or isCasementAwningPicture Or isCasementAwningTransom Or isCasementBay Or isCasementBow Then
                    If isHeritage Or isClassic Then
                        ' Only the crank-out and push-out model names are handled. Any other model
                        ' on a Heritage or Classic casement leaves the code at NONE.
                        If modelName = "Crank Out" Or modelName = "Match Crank Out Profile" Then
                            ' This reads as Frame Only, or a Component Part Kit whose part
                            ' type mentions Stops or Operator Cover.
                            If selUnitType = "Frame Only" Or selUnitType = "Component Part Kit" And (selPartType.Contains("Stops") Or selPartType.Contains("Operator Cover")) Then
                                If hinging = "S" Or isCasementAwningPicture Or isCasementAwningTransom Then
                                    vintageCode = "CSVNT1"
                                Else
                                    vintageCode = "CSVNT1"
                                End If
                            ElseIf selUnitType = "Sash Only" Or selUnitType = "Glass Only" Or selUnitType = "Grille Only" Then
                                ' An empty hinging value is handled the same as S.
                                If Not (hinging = "S" Or hinging = "") Then
                                    vintageCode = "CSVNT2"
                                Else
                                    vintageCode = "CSVNT6"
                                End If
                            ElseIf selUnitType = "Screen Only" Then
                                vintageCode = "CSVNT1"
                            Else
                                vintageCode = "CSVNTX"
                            End If
                        ElseIf modelName = "Push Out" Or modelName = "Match Push Out Profile" Then
                            If selUnitType = "Sash Only" Or selUnitType = "Frame Only" Then
                                vintageCode = "CSVNT7"
                            Else
                                vintageCode = "CSVNT5"
                            End If
                        End If
                    ElseIf isUltra Then
                        ' The final Or clause binds as Component Part Kit And (Stops, Operator
                        ' Cover or PDL Kit). Units such as Complete Unit or Mull Kit skip this
                        ' block and fall to the extension jamb test or UCVNTX.
                        If selUnitType = "Frame Only" Or selUnitType = "Sash Only" Or selUnitType = "Glass Only" Or selUnitType = "Grille Only" Or selUnitType = "Screen Only" Or
                            selUnitType = "Component Part Kit" And (selPartType.Contains("Stops") Or selPartType.Contains("Operator Cover") Or selPartType = "PDL Kit") Then
                            ' Each model pair maps to its own UCVNT family. A model name outside
                            ' the listed pairs leaves the code at NONE.
                            If modelName = "Crank Out" Or modelName = "Match Crank Out Profile" Then
                                ' The Euro Hinge variant needs the hardware text to contain Euro
                                ' Hinge, a frame or sash part, and hinging other than S. Glass,
                                ' grille and screen parts keep the plain code.
                                If windowHardware.Contains("Euro Hinge") And (selUnitType = "Frame Only" Or selUnitType = "Sash Only") And Not hinging = "S" Then
                                    vintageCode = "UCVNT6E"
                                Else
                                    vintageCode = "UCVNT6"
                                End If
                            ElseIf modelName = "Push Out" Or modelName = "Match Push Out Profile" Then
                                If windowHardware.Contains("Euro Hinge") And (selUnitType = "Frame Only" Or selUnitType = "Sash Only") And Not hinging = "S" Then
                                    vintageCode = "UCVNT5E"
                                    ' The outer test allows only Frame Only or Sash Only, so
                                    ' the -RET variant can apply here only to Frame Only.
                                    If (screenType = "Retractable Screen Prep" Or screenType = "Retractable Screen") And (selUnitType = "Frame Only" Or selUnitType = "Screen Only") Then
                                        vintageCode = "UCVNT5E-RET"
                                    End If
                                ElseIf (selUnitType = "Frame Only" Or selUnitType = "Sash Only") And Not hinging = "S" Or
                                    selUnitType = "Screen Only" And (screenType = "Retractable Screen Prep" Or screenType = "Retractable Screen") Then
                                    vintageCode = "UCVNT5"
                                    ' The -RET override applies to Frame Only and Screen Only. A
                                    ' Sash Only push-out keeps UCVNT5 even with a retractable
                                    ' screen.
                                    If (screenType = "Retractable Screen Prep" Or screenType = "Retractable Screen") And (selUnitType = "Frame Only" Or selUnitType = "Screen Only") Then
                                        vintageCode = "UCVNT5-RET"
                                    End If
                                Else
                                    vintageCode = "UCVNT8"
                                End If
                            ElseIf modelName = "EP Crank Out" Or modelName = "Match EP Crank Out Profile" Then
                                If windowHardware.Contains("Euro Hinge") And (selUnitType = "Frame Only" Or selUnitType = "Sash Only") And Not hinging = "S" Then
                                    vintageCode = "UCVNT4E"
                                Else
                                    vintageCode = "UCVNT4"
                                End If
                            ElseIf modelName = "EP Push Out" Or modelName = "Match EP Push Out Profile" Then
                                ' EP Push Out starts with UCVNT1 and switches to the -RET code
                                ' only for a frame or screen part with either retractable screen
                                ' answer.
                                vintageCode = "UCVNT1"
                                If (screenType = "Retractable Screen Prep" Or screenType = "Retractable Screen") And (selUnitType = "Frame Only" Or selUnitType = "Screen Only") Then
                                    vintageCode = "UCVNT1-RET"
                                End If
                            ElseIf modelName = "XL Crank Out" Or modelName = "Match XL Crank Out Profile" Then
                                ' For XL Crank Out only awnings differ. Casements, bays, bows,
                                ' pictures and transoms all get UCVNT3.
                                If isAwning Then
                                    vintageCode = "UCVNT2"
                                Else
                                    vintageCode = "UCVNT3"
                                End If
                            End If
                        ElseIf selUnitType = "Component Part Kit" And selPartType = "Extension Jambs" And Not (isCasementBay Or isCasementBow) Then
                            vintageCode = "UCVNT7"
                        Else
                            vintageCode = "UCVNTX"
                        End If
                    End If
                ElseIf isFrenchCasement Then
                    ' Heritage and Classic French casements know only Crank Out and Push Out. Any
                    ' other model leaves NONE.
                    If isHeritage Or isClassic Then
                        If modelName = "Crank Out" Then
                            ' This unit-type gate includes PDL Kit, while the Ultra French
                            ' casement gate below does not. An Ultra PDL Kit crank-out therefore
                            ' gets UCVNTX.
                            If selUnitType = "Frame Only" Or selUnitType = "Sash Only" Or selUnitType = "Glass Only" Or selUnitType = "Grille Only" Or selUnitType = "Screen Only" Or
                                selUnitType = "Component Part Kit" And (selPartType.Contains("Stops") Or selPartType.Contains("Operator Cover") Or selPartType = "PDL Kit") Then
                                vintageCode = "FCVNT1"
                            Else
                                vintageCode = "CSVNTX"
                            End If
                        ElseIf modelName = "Push Out" Then
                            vintageCode = "CSVNT5"
                        End If
                    ElseIf isUltra Then
                        ' Extension jambs are checked before the model name, so they get
                        ' UCVNT7 for any model.
                        If selUnitType = "Component Part Kit" And selPartType = "Extension Jambs" Then
                            vintageCode = "UCVNT7"
                        ElseIf modelName = "Crank Out" Then
                            ' Ultra French casement models other than Crank Out and Push Out,
                            ' apart from the extension jamb case above, leave the code at NONE.
                            If selUnitType = "Frame Only" Or selUnitType = "Sash Only" Or selUnitType = "Glass Only" Or selUnitType = "Grille Only" Or selUnitType = "Screen Only" Or
                                selUnitType = "Component Part Kit" And (selPartType.Contains("Stops") Or selPartType.Contains("Operator Cover")) Then
                                vintageCode = "UFVNT1"
                            Else
                                vintageCode = "UCVNTX"
                            End If
                        ElseIf modelName = "Push Out" Then
                            vintageCode = "UCVNT5"
                            ' Unlike the casement branch, the retractable variant here does
                            ' not depend on the unit type.
                            If screenType = "Retractable Screen Prep" Or screenType = "Retractable Screen" Then
                                vintageCode = "UCVNT5-RET"
                            End If
                        End If
                    End If
                ElseIf isSlidingDoor Then
                    ' This is the same 4-panel, 1 3/4" door case that switched on the filter
                    ' for current production.
                    If (selUnitType = "Complete Unit" Or selUnitType = "Mull Kit" Or selUnitType = "Glass Only" Or selUnitType = "Astragal Only" Or selUnitType = "Sill Only") And
                        sQNumberPanels = 4 And frameThickness = "1 3/4""" Then
                        ' Contains is used on the hardware text, so any hardware answer that
                        ' includes Dual Point takes the B or A variant depending on the unit type.
                        If doorHardware.Contains("Dual Point") Then
                            If selUnitType = "Complete Unit" Or selUnitType = "Mull Kit" Then
                                vintageCode = "GAVNT7B"
                            Else
                                vintageCode = "GAVNT7A"
                            End If
                        Else
                            vintageCode = "GAVNT7"
                        End If
                    ElseIf selUnitType = "Frame Only" Or selUnitType = "Sash Only" Or selUnitType = "Component Part Kit" Then
                        If modelName = "Viewport" Then
                            vintageCode = "GAVNT4"
                        ElseIf sQNumberPanels = 4 Then
                            ' The 2 1/4" case is met when either the frame or the panel thickness
                            ' matches. Dual Point is tested before Multi-Point, so hardware text
                            ' holding both yields a Dual Point code.
                            If frameThickness = "2 1/4""" Or panelThickness = "2 1/4""" Then
                                If selUnitType = "Sash Only" And doorHardware.Contains("Dual Point") Then
                                    vintageCode = "GAVNT9B"
                                ElseIf doorHardware.Contains("Dual Point") Then
                                    vintageCode = "GAVNT9A"
                                ElseIf selUnitType = "Sash Only" And doorHardware.Contains("Multi-Point") Then
                                    vintageCode = "GAVNT10"
                                ElseIf selUnitType = "Sash Only" Then
                                    vintageCode = "GAVNT9C"
                                Else
                                    vintageCode = "GAVNT9"
                                End If
                            ElseIf selUnitType = "Sash Only" And doorHardware.Contains("Dual Point") Then
                                vintageCode = "GAVNT6B"
                            ElseIf doorHardware.Contains("Dual Point") Then
                                vintageCode = "GAVNT6A"
                            ElseIf selUnitType = "Sash Only" Then
                                vintageCode = "GAVNT6C"
                            Else
                                vintageCode = "GAVNT6"
                            End If
                        ElseIf sQNumberPanels > 1 Then
                            If frameThickness = "2 1/4""" Or panelThickness = "2 1/4""" Then
                                If selUnitType = "Sash Only" And doorHardware.Contains("Dual Point") Then
                                    vintageCode = "GAVNT9B"
                                ElseIf doorHardware.Contains("Dual Point") Then
                                    vintageCode = "GAVNT9A"
                                ElseIf selUnitType = "Sash Only" Then
                                    vintageCode = "GAVNT9C"
                                Else
                                    vintageCode = "GAVNT9"
                                End If
                            ElseIf selUnitType = "Sash Only" And doorHardware.Contains("Dual Point") Then
                                vintageCode = "GAVNT1B"
                            ElseIf doorHardware.Contains("Dual Point") Then
                                vintageCode = "GAVNT1A"
                            ElseIf selUnitType = "Sash Only" Then
                                vintageCode = "GAVNT1C"
                            Else
                                vintageCode = "GAVNT1"
                            End If
                        Else
                            ' One panel or fewer, including 0 when the count was never set, gets
                            ' GAVNT1.
                            vintageCode = "GAVNT1"
                        End If
                    ElseIf selUnitType = "Grille Only" Then
                        If modelName = "Viewport" Then
                            vintageCode = "GAVNT4"
                        ElseIf sQNumberPanels = 4 Then
                            vintageCode = "GAVNT8"
                        Else
                            vintageCode = "GAVNT2"
                        End If
                    ElseIf selUnitType = "Screen Only" Then
                        If modelName = "Viewport" Then
                            vintageCode = "GAVNT4"
                        ElseIf (modelName = "Garden-Aire" Or modelName = "Complementary Forgent - Wood") And (isHeritage Or isClassic) Then
                            vintageCode = "GAVNT3"
                        Else
                            vintageCode = "GAVNT5"
                        End If
                    End If
                ElseIf isExteriorDoor Then
                    ' These two answers are read only here because no other branch uses them.
                    sashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
                    panelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True)
                    ' Both dimension strings start empty and the flag starts False, so when a
                    ' dimension cannot be read the later exact match fails.
                    csswdimval = ""
                    csshdimval = ""
                    exceptionGettingDim = False
                    ' A missing dimension or answer leaves the value empty, so the flag stays
                    ' False.
                    _dim = SourceWindow.Dimensions("Call Width")
                    If _dim IsNot Nothing AndAlso _dim.CurrentAnswer IsNot Nothing Then
                        csswdimval = _dim.CurrentAnswer.DisplayName
                    End If
                    _dim = SourceWindow.Dimensions("Call Height")
                    If _dim IsNot Nothing AndAlso _dim.CurrentAnswer IsNot Nothing Then
                        csshdimval = _dim.CurrentAnswer.DisplayName
                    End If
                    ' The flag is set only for the exact display pair 3-0 by 8-0. XDFG10FG
                    ' depends on it.
                    If csswdimval = "3-0" AndAlso csshdimval = "8-0" Then
                        exceptionGettingDim = True
                    End If

                    If selUnitType = "Frame Only" Or selUnitType = "Sash Only" Then
                        ' Fiberglass and fire-rated steel frames or sashes skip the swing logic
                        ' and get XDVNTX.
                        If Not sashMaterial = "Fiberglass" And Not sashMaterial = "Steel (Fire Rated)" Then
                            ' Only Inswing and Outswing are handled. Any other operation value
                            ' leaves the code at NONE.
                            If operation = "Inswing" Then
                                ' The door sill is read from the parent wrapping, not from
                                ' this window.
                                doorSill = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
                                ' Aluminum sills split by model. For example, a Craftsman inswing
                                ' sash on an aluminum sill gets CFVNT1, while the same model on
                                ' any other sill gets CFVNT2.
                                If doorSill = "Aluminum" Then
                                    If modelName <> "Craftsman" Then
                                        vintageCode = "XDVNT1"
                                    Else
                                        vintageCode = "CFVNT1"
                                    End If
                                ElseIf modelName <> "Craftsman" Then
                                    vintageCode = "XDVNTX"
                                Else
                                    vintageCode = "CFVNT2"
                                End If
                            ElseIf operation = "Outswing" Then
                                ' Outswing Ultra doors get the generic code, and Heritage or
                                ' Classic outswing doors get XDVNT3.
                                If isUltra Then
                                    vintageCode = "XDVNTX"
                                Else
                                    vintageCode = "XDVNT3"
                                End If
                            End If
                        Else
                            vintageCode = "XDVNTX"
                        End If
                    ElseIf selUnitType = "Screen Only" Then
                        ' Screen Only with any other screen type keeps NONE.
                        If screenType = "Sliding Screen" Then
                            vintageCode = "XDVNT4"
                        End If
                    ElseIf selUnitType = "Glass Only" AndAlso sashMaterial = "Fiberglass" AndAlso panelStyle = "10 (Flush Glazed)" Then
                        If exceptionGettingDim Then
                            vintageCode = "XDFG10FG"
                        End If
                    End If
                ElseIf isMultiSlide Then
                    ' The Madison case is tested first and needs both Dual Point hardware and a
                    ' handle type containing Madison. A sash that has Dual Point without Madison
                    ' falls to MSVNT1A.
                    If selUnitType = "Sash Only" And doorHardware.Contains("Dual Point") And doorHandleType.Contains("Madison") Then
                        vintageCode = "MSVNT2"
                    ElseIf (selUnitType = "Frame Only" Or selUnitType = "Sash Only") And (doorHardware.Contains("Dual Point") Or doorHardware.Contains("Single Point")) Then
                        If selUnitType = "Sash Only" Then
                            vintageCode = "MSVNT1A"
                        Else
                            vintageCode = "MSVNT1"
                        End If
                    ElseIf selUnitType = "Sash Only" Then
                        vintageCode = "MSVNT1B"
                    Else
                        vintageCode = "MSVNTX"
                    End If
                ElseIf isFoldingDoor Then
                    ' Only a one-wide unit with stationary panels gets the STA code. Every
                    ' other folding unit gets the generic code.
                    If isOneWide AndAlso stationaryPanels = "Yes" Then
                        vintageCode = "FDSTA1"
                    Else
                        vintageCode = "VDVNTX"
                    End If
                ElseIf isFoldingWindow Then
                    If isOneWide AndAlso stationaryPanels = "Yes" Then
                        vintageCode = "FWSTA1"
                    Else
                        vintageCode = "VWVNTX"
                    End If
                ElseIf isSingleSliding Or isDoubleSliding Or isTripleSliding Or isQuadSliding Then
                    vintageCode = "SWVNTX"
                ElseIf isPocketWindow Then
                    vintageCode = "PWVNTX"
                ElseIf isDoubleHung Or isSingleHung Or isDoubleHungBay Or isSingleHungBay Or isDoubleSingleHungStudio Or isDoubleSingleHungTransom Or isDoubleSlider Or isTripleSlider Or isSashKit Then
                    ' This setting is changed only here. This method never sets it back to
                    ' True.
                    If (isDoubleHungBay Or isSingleHungBay) And isUltra And (wodType = "Complete Unit" Or wodType = "Mull Kit" Or wodType = "Frame Only") Then
                        Vintage.RequireAllUnitsInWindowSetSelected = False
                    End If
                    ' This block tests wodType directly, not selUnitType, so for field service
                    ' the replacement item does not steer it.
                    If modelName.Contains("XL Sterling") And isUltra Then
                        ' Hung transoms and unit types such as Sash Only or Glass Only get XLVNTX
                        ' instead.
                        If (wodType = "Complete Unit" Or wodType = "Mull Kit" Or wodType = "Frame Only" Or wodType = "Screen Only") And Not isDoubleSingleHungTransom Then
                            vintageCode = "XLVNT1-DEV"
                        Else
                            vintageCode = "XLVNTX"
                        End If
                    ElseIf modelName.Contains("XL Sterling") And isHeritage Then
                        vintageCode = "XLVNT2"
                    ElseIf modelName.Contains("Majesta") Then
                        If wodType = "Screen Only" Then
                            vintageCode = "MJVNT1"
                        ElseIf Not wodType = "Complete Unit" And Not wodType = "Mull Kit" Then
                            vintageCode = "MJVNTX"
                        End If
                    ElseIf modelName = "Sterling" Then
                        If isUltra And (wodType = "Complete Unit" Or wodType = "Mull Kit" Or wodType = "Frame Only" Or wodType = "Screen Only") Then
                            vintageCode = "DHVNT1-DEV"
                        ElseIf wodType = "Frame Only" Or wodType = "Sash Only" Or wodType = "Jambliner Only" Then
                            vintageCode = "DHVNT1"
                        End If
                    ElseIf modelName = "Traditional" Then
                        If isUltra And (wodType = "Complete Unit" Or wodType = "Mull Kit" Or wodType = "Frame Only" Or wodType = "Screen Only") Then
                            ' Ultra Traditional sliders as Complete Unit or Mull Kit keep
                            ' NONE.
                            If Not (isDoubleSlider Or isTripleSlider) Then
                                vintageCode = "DHVNT2-DEV"
                            ElseIf Not wodType = "Complete Unit" And Not wodType = "Mull Kit" Then
                                vintageCode = "SLVNT1"
                            End If
                        ElseIf isDoubleSlider Or isTripleSlider Then
                            vintageCode = "SLVNT1"
                        ElseIf wodType = "Frame Only" Or wodType = "Sash Only" Or wodType = "Jambliner Only" Or wodType = "Glass Only" Then
                            vintageCode = "DHVNT2"
                        Else
                            vintageCode = "DHVNT3"
                        End If
                    ElseIf modelName = "Match Traditional Profile" Then
                        If isUltra And (wodType = "Complete Unit" Or wodType = "Mull Kit" Or wodType = "Frame Only") And Not isDoubleSingleHungTransom Then
                            vintageCode = "DHVNT3-DEV"
                        Else
                            vintageCode = "DHVNT3"
                        End If
                    ElseIf modelName = "Match Sterling Profile" Then
                        If isUltra And (wodType = "Complete Unit" Or wodType = "Mull Kit" Or wodType = "Frame Only") And Not isDoubleSingleHungTransom Then
                            vintageCode = "DHVNT4-DEV"
                        Else
                            vintageCode = "DHVNT4"
                        End If
                    End If
                ElseIf isSwingingDoorTransom Or isSlidingDoorTransom Then
                    ' Heritage and Classic transoms, and Ultra transoms with other unit types or
                    ' profiles, keep NONE.
                    If isUltra And (wodType = "Complete Unit" Or wodType = "Mull Kit" Or wodType = "Frame Only") Then
                        Select Case frameProfile
                            Case "USPSS", "URSPSS", "UMDSS", "URMDSS"
                                vintageCode = "UTVNT1"
                        End Select
                    End If
                End If
            ElseIf isVistaLuxe Then
                vintageCode = "VLVNTX"
                If isSingleSliding Or isDoubleSliding Or isTripleSliding Or isQuadSliding Then
                    vintageCode = "SWVNTX"
                End If
                ' This chain always assigns a code, because its Else supplies VLVNT7.
                If sillfromut.Contains("Inswing") Then
                    vintageCode = "VLVNT9"
                ElseIf (isCasement Or isAwning) And hinging = "S" And selUnitType = "Sash Only" Then
                    vintageCode = "VLVNT1"
                ElseIf isVistaLuxeWoodCore And selUnitType = "Glass Only" And Not isRadiusHead Then
                    vintageCode = "VLVNT2"
                ElseIf isVistaLuxeWoodCore And selUnitType = "Glass Only" And isRadiusHead Then
                    vintageCode = "VLVNT5"
                Else
                    vintageCode = "VLVNT7"
                End If
                ' The sliding door block replaces whatever the chain above chose. It reuses the
                ' GAVNT9 codes for 2 1/4" frames or panels.
                If isSlidingDoor Then
                    If (selUnitType = "Complete Unit" Or selUnitType = "Mull Kit") And sQNumberPanels = 4 And frameThickness = "1 3/4""" Then
                        If doorHardware.Contains("Dual Point") Then
                            vintageCode = "VLVNT4C"
                        Else
                            vintageCode = "VLVNT4"
                        End If
                    ElseIf (selUnitType = "Frame Only" Or selUnitType = "Sash Only") And sQNumberPanels = 4 Then
                        If frameThickness = "2 1/4""" Or panelThickness = "2 1/4""" Then
                            If selUnitType = "Sash Only" And doorHardware.Contains("Dual Point") Then
                                vintageCode = "GAVNT9B"
                            ElseIf doorHardware.Contains("Dual Point") Then
                                vintageCode = "GAVNT9A"
                            ElseIf selUnitType = "Sash Only" And doorHardware.Contains("Multi-Point") Then
                                vintageCode = "GAVNT10"
                            ElseIf selUnitType = "Sash Only" Then
                                vintageCode = "GAVNT9C"
                            Else
                                vintageCode = "GAVNT9"
                            End If
                        ElseIf selUnitType = "Sash Only" And doorHardware.Contains("Dual Point") Then
                            vintageCode = "VLVNT4B"
                        ElseIf doorHardware.Contains("Dual Point") Then
                            vintageCode = "VLVNT4A"
                        ElseIf selUnitType = "Sash Only" Then
                            vintageCode = "VLVNT4D"
                        Else
                            vintageCode = "VLVNT4"
                        End If
                    ElseIf (selUnitType = "Frame Only" Or selUnitType = "Sash Only") And sQNumberPanels > 1 Then
                        If frameThickness = "2 1/4""" Or panelThickness = "2 1/4""" Then
                            If selUnitType = "Sash Only" And doorHardware.Contains("Dual Point") Then
                                vintageCode = "GAVNT9B"
                            ElseIf doorHardware.Contains("Dual Point") Then
                                vintageCode = "GAVNT9A"
                            ElseIf selUnitType = "Sash Only" Then
                                vintageCode = "GAVNT9C"
                            Else
                                vintageCode = "GAVNT9"
                            End If
                        ElseIf selUnitType = "Sash Only" And doorHardware.Contains("Dual Point") Then
                            vintageCode = "VLVNT6A"
                        ElseIf doorHardware.Contains("Dual Point") Then
                            vintageCode = "VLVNT6"
                        ElseIf selUnitType = "Sash Only" Then
                            vintageCode = "VLVNT10"
                        Else
                            vintageCode = "VLVNTX"
                        End If
                    ElseIf selUnitType = "Screen Only" Then
                        ' A VistaLuxe Screen Only sliding door shares VLVNT4 with the standard
                        ' 4-panel Complete Unit.
                        vintageCode = "VLVNT4"
                    Else
                        vintageCode = "VLVNTX"
                    End If
                End If
                ' Inswing exterior doors always end as VLVNT8 unless the multi-slide or
                ' transom blocks overwrite it.
                If isExteriorDoor Then
                    ' An outswing exterior door that is not a Sliding Screen order keeps whatever
                    ' code the earlier blocks set.
                    If operation = "Inswing" Then
                        vintageCode = "VLVNT8"
                    ElseIf selUnitType = "Screen Only" AndAlso screenType = "Sliding Screen" Then
                        vintageCode = "VLVNT3"
                    End If
                End If
                ' Multi-slide mirrors the Heritage logic with VMS-prefixed codes and overrides
                ' every VistaLuxe code set before it.
                If isMultiSlide Then
                    If selUnitType = "Sash Only" And doorHardware.Contains("Dual Point") And doorHandleType.Contains("Madison") Then
                        vintageCode = "VMSVNT2"
                    ElseIf (selUnitType = "Frame Only" Or selUnitType = "Sash Only") And (doorHardware.Contains("Dual Point") Or doorHardware.Contains("Single Point")) Then
                        If selUnitType = "Sash Only" Then
                            vintageCode = "VMSVNT1A"
                        Else
                            vintageCode = "VMSVNT1"
                        End If
                    ElseIf selUnitType = "Sash Only" Then
                        vintageCode = "VMSVNT1B"
                    Else
                        vintageCode = "VMSVNTX"
                    End If
                End If
                If isSlidingDoorTransom AndAlso (wodType = "Complete Unit" Or wodType = "Mull Kit" Or wodType = "Frame Only") Then
                    Select Case frameProfile
                        Case "VLSPSS", "VLRSPSS"
                            vintageCode = "UTVNT2"
                        ' Any other profile resets the code to NONE, so Vintage is not
                        ' range-filtered.
                        Case Else
                            vintageCode = "NONE"
                    End Select
                End If
            End If

            If vintageCode <> "NONE" Then
                ' All answers are hidden first. The loop below then shows back only those
                ' whose range covers the production date.
                Vintage.HideAllAnswers()
                ' The question is unlocked and made visible before any answer is shown again, so a
                ' Vintage that was locked or hidden becomes selectable once a code applies.
                Vintage.Locked = False
                Vintage.Visible = True
                ' Today's month and year are the defaults. They stay in effect when either
                ' production question is hidden or has no answer matching its stored value.
                currentMonth = Date.Today.Month
                currentYear = Date.Today.Year
                If MonthProduced.Visible And YearProduced.Visible Then
                    ' Each stored backend value is compared with every answer's ToString. The
                    ' matching answer's FloatValue, not the stored text, becomes the month or year
                    ' used in the range test.
                    monthProducedValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Month Produced", True)
                    yearProducedValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Year Produced", True)
                    ' The loops do not stop at the first match, so the last answer matching
                    ' the stored value wins.
                    For Each monthAnswer In MonthProduced.Answers
                        If monthAnswer.ToString() = monthProducedValue Then
                            currentMonth = monthAnswer.FloatValue
                        End If
                    Next
                    For Each yearAnswer In YearProduced.Answers
                        If yearAnswer.ToString() = yearProducedValue Then
                            currentYear = yearAnswer.FloatValue
                        End If
                    Next
                End If

                For Each vintageAnswer In Vintage.Answers
                    ' The bounds are reset for each answer so that a range parsed for the previous
                    ' answer never carries over when this answer's lookup returns nothing.
                    startMonth = 0
                    startYear = 0
                    endMonth = 0
                    endYear = 0
                    ' Each answer has its own START and END entry, keyed by its backend name
                    ' and the vintage code. The same answer can therefore have different
                    ' ranges under different codes.
                    startDate = CommonConstants.PK_LookupAttribute(SourceWindow, "290", vintageAnswer.BackendName, "START", vintageCode)
                    ' The first two characters give the month and the last four give the year.
                    ' For example, 03-2015 gives month 3 and year 2015. A failed parse leaves
                    ' the value at 0.
                    If Not startDate = "" And startDate.Contains("-") Then
                        ' Left takes two characters, so a single-digit month written as 3-2015
                        ' gives 3- and the parse fails, leaving startMonth at 0.
                        Single.TryParse(Left(startDate, 2), startMonth)
                        Single.TryParse(Right(startDate, 4), startYear)
                    End If
                    ' A missing or undashed END leaves endYear at 0, so the year test below
                    ' fails and the answer stays hidden. A missing START leaves 0, so the
                    ' range is open at the start.
                    endDate = CommonConstants.PK_LookupAttribute(SourceWindow, "290", vintageAnswer.BackendName, "END", vintageCode)
                    If Not endDate = "" And endDate.Contains("-") Then
                        Single.TryParse(Left(endDate, 2), endMonth)
                        Single.TryParse(Right(endDate, 4), endYear)
                    End If
                    ' Example: for a range 03-2015 to 06-2018, 02-2015 is hidden, 04-2015 is
                    ' shown, any month of 2016 or 2017 is shown, 06-2018 is shown and 07-2018
                    ' is hidden.
                    If currentYear >= startYear And currentYear <= endYear Then
                        ' When start and end fall in the same year, both month bounds apply at
                        ' once.
                        If currentYear = startYear And currentYear = endYear Then
                            If currentMonth >= startMonth And currentMonth <= endMonth Then
                                vintageAnswer.Visible = True
                            End If
                        ElseIf currentYear = startYear Then
                            If currentMonth >= startMonth Then
                                vintageAnswer.Visible = True
                            End If
                        ElseIf currentYear = endYear Then
                            If currentMonth <= endMonth Then
                                vintageAnswer.Visible = True
                            End If
                        Else
                            vintageAnswer.Visible = True
                        End If
                    End If
                Next
            End If

            ' StartsWith also matches VLVNTX. Codes such as VMSVNT, UTVNT2 or GAVNT9, set
            ' inside the VistaLuxe branch, are not matched.
            If vintageCode.StartsWith("VLVNT") And Not (isUserOnDevServer Or isUserOnTestServer) Then
                Vintage.Answers.SetVisible(False, "#121")
            End If
            ' This runs after the hide above so the count reflects the final visible set.
            ' Undecided is offered only when more than one answer remains and the unit is not
            ' a Complete Unit or Mull Kit.
            If Vintage.Visible And Vintage.VisibleAnswerCount() > 1 And Not selUnitType = "Complete Unit" And Not selUnitType = "Mull Kit" Then
                ' Undecided is made visible even though HideAllAnswers hid it, so it can be
                ' offered beside the dated answers. With only one answer left it stays hidden.
                Vintage.Answers.SetVisible(True, "Undecided")
            End If
            ' visCol is filled only for current-order Ultra hung units sold as Complete Unit
            ' or Mull Kit. In every other case it is passed empty.
            If isUltra And (isDoubleHung Or isSingleHung Or isDoubleSingleHungStudio Or isDoubleHungBay Or isSingleHungBay) And
                (selUnitType = "Complete Unit" Or selUnitType = "Mull Kit") And Not isFieldService Then
                ' Answers are collected by display name, in the order Vintage.Answers returns
                ' them, with one fixed name always left out.
                For Each visibleAnswer In Vintage.Answers
                    ' Only answers still visible after all the hiding above are collected.
                    If Not visibleAnswer.DisplayName = "#1117" And visibleAnswer.Visible Then
                        visCol.Add(visibleAnswer.DisplayName)
                    End If
                Next
            End If
        End If

        ' Validation runs whether or not the filter applied. Only the returns for a missing
        ' Vintage question or missing unit type skip it.
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, Vintage, visCol)
        ' The question-level validation runs after the shared internal-answer check, on the same
        ' Vintage object whose answers were just changed.
        ValidateCurrentQuestion(Vintage, SourceWindow)
    End Sub

End Class
