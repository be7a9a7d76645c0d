' Decides which exterior color questions a window shows and which color answers each one offers,
' then makes exterior colors match across the window's group. Validate_ExteriorColorQuestions
' first reads finish, unit and part answers from the source window with
' GetQuestionCurrentBackEndValue and the CC_ helper flags. It then runs ordered regions for
' combination color, sash, frame and bar, followed by unit- and series-specific constraints. Every
' region sets Visible on the same ByRef Question objects, so a later assignment wins over an
' earlier one. Each color question gets a finish or table name through
' ValidateColorAnswersFromTable, and single answers such as Hartford Green or the custom colors
' are hidden after that call. ValidateCurrentQuestion then runs on the color questions, and
' outside the Parts series the first window in the group that has a color becomes the owner, whose
' color is copied and locked into every other window.
Partial Public Class WindowQuestionFiltering_Species_Finish_Color
    Inherits WeltaRia.VSAPKLibrary
#Region "Color Questions Filtering"

    ''' <summary>
    ''' Changes the passed questions in place: Visible, Locked, CommonLocked and current answers.
    ''' ExteriorColor may be Nothing, in which case the method returns at once. Most later regions
    ''' use ExteriorSashColor, ExteriorFrameColor, ExteriorBarColor, CasingExteriorColor and the
    ''' custom combination questions without a Nothing test, so they expect real Question objects
    ''' whenever those regions are reached.
    ''' </summary>
    Private Sub Validate_ExteriorColorQuestions(ByVal SourceWindow As WeltaRia.AWindow, ByVal strSeries As String, ByRef ExteriorColor As WeltaRia.Question, ByRef FirstCustomExteriorMilenixColorCode As Question, ByRef SecondCustomExteriorMilenixColorCode As Question, ByRef ThirdCustomExteriorMilenixColorCode As Question, ByRef FourthCustomExteriorMilenixColorCode As Question, ByRef FifthCustomExteriorMilenixColorcode As Question, ByVal ExteriorSashColor As Question, ByRef ExteriorFrameColor As Question, ByRef ComboColor As Question, ByRef CustomComboColor As Question, ByRef CustomComboColorApproval As Question, ByRef ExteriorBarColor As Question, ByRef CasingExteriorColor As Question, ByRef CustomCombinationColorApprovedBy As Question, ByRef CustomCombinationColorApprovalComments As Question, ByRef CustomCombinationColorListAddon As Question, ByRef CustomCombinationColorShipListAddon As Question)
#Region "     Declarations "
        Dim blnIs4500 As Boolean
        Dim blnIsExteriorDoor As Boolean
        Dim blnIsFSCSliding As Boolean
        Dim blnIsFSCTransom As Boolean
        Dim blnIsSlidingTransom As Boolean
        Dim blnIsDirectSet As Boolean
        Dim blnisDS As Boolean
        Dim blnisDSC As Boolean
        Dim blnIsInternal As Boolean
        Dim strSidelite As String
        Dim blnIsVinyl As Boolean
        Dim blnIsOnDevServer As Boolean
        Dim blnIsNewPanels As Boolean
        Dim blnIsHeritageUltraClassic As Boolean
        Dim blnIsLinealBulkParts As Boolean
        Dim blnIsLinealInteriorCasing As Boolean
        Dim blnIsLinealExteriorCasing As Boolean
        Dim blnIsLinealGlazingBead As Boolean
        Dim strSashMaterial As String
        Dim strGlazingBead As String
        Dim strScreenTrack As String
        Dim blnIsPDLKit As Boolean
        Dim strExteriorCasing As String
        Dim blnIsComponentPartsExtCasing As Boolean
        Dim blnIsComponentPartsIntCasing As Boolean
        Dim blnIsComponentParts As Boolean
        Dim blnIsComponentPartsHardware As Boolean
        Dim blnIsComponentPartsWeatherstrip As Boolean
        Dim blnIsComponentPartsGlazingBead As Boolean
        Dim blnIsComponentPartsFrame As Boolean
        Dim blnIsComponentPartsSash As Boolean
        Dim strStormWdwCombo As String
        Dim blnIsLatitudeOrWindquestSeries As Boolean
        Dim blnIsWindquestSeries As Boolean
        Dim strComboColorApproval As String
        Dim strApprovedBy As String
        Dim strWoodExteriorBar As String
        Dim strExteriorFinish As String
        Dim strExteriorSashFinish As String
        Dim strExteriorFrameFinish As String
        Dim strExteriorCasingFinish As String
        Dim strAstragalMargin As String
        Dim strExteriorBarFinish As String
        Dim strSaddleMaterial As String
        Dim strUnitType As String
        Dim strSideliteOperation As String
        Dim strComponentPart As String
        Dim strComponentPartType As String
        Dim strCasingColor As String
        Dim strFrameColor As String
        Dim strComboColor As String
        Dim strCasingAnswer As String
        Dim strInteriorCasingOption As String
        Dim blnIsCGImyQPanelOnly As Boolean
        Dim strpetportal_Question As String
        Dim strRequiredColorSelection As String
#End Region
        ' Every later line uses ExteriorColor without a Nothing test, and this guard is what
        ' allows that. For example, strSeries "VistaLuxe Collection AL" returns here with every
        ' question untouched, and the group color sync at the end is skipped as well.
        If ExteriorColor Is Nothing Or strSeries = "VistaLuxe Collection AL" Then Exit Sub
        ' strSidelite holds the answer to "Match All Exterior Colors". When it is "Yes", the sash
        ' region fills only ExteriorColor and the frame and bar finish regions are skipped, so one
        ' exterior color stands for every part.
        strSidelite = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Match All Exterior Colors", True)
#Region "         Get Windows Answers "
        ' The answers are read once here, and the regions below compare against these copies. Only
        ' the group sync near the end reads question values again, window by window.
        strExteriorFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Finish Type", True)
        strExteriorSashFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Sash Finish", True)
        strExteriorFrameFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Finish", True)
        strExteriorCasingFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Casing Finish", True)
        strAstragalMargin = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Astragal Margin Cover Finish", True)
        strExteriorBarFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Divided Lite Bar Finish", True)
        strSaddleMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Saddle Material", True)
        strUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        strSideliteOperation = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sidelite Operation", True)
        strComponentPart = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True)
        strComponentPartType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part Type", True)
        strSashMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        strGlazingBead = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glazing Bead", True)
        strScreenTrack = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen Track", True)
        blnIsVinyl = CC_IsVinyl(SourceWindow)
        blnIs4500 = CC_Is4500(SourceWindow)
        blnIsExteriorDoor = CC_IsFSCExteriorDoor(SourceWindow)
        blnIsFSCSliding = CC_IsFSCSlidingDoor(SourceWindow)
        blnIsFSCTransom = CC_IsFSCSwingingDoorTransom(SourceWindow)
        blnIsSlidingTransom = CC_IsFSCSlidingDoorTransom(SourceWindow)
        blnIsDirectSet = CC_IsDirectSet(SourceWindow)
        blnIsDSC = CC_IsVistaLuxeDirectSet(SourceWindow)
        blnisDS = CC_IsVistaLuxeCasementAwningDirectSet(SourceWindow)
        blnIsInternal = CC_IsInternal(SourceWindow)
        blnIsOnDevServer = CC_IsUserOnDevServer(SourceWindow)
        blnIsNewPanels = CC_IsNewKDoorPanels(SourceWindow)
        blnIsHeritageUltraClassic = False
        ' The series flags test SourceWindow.SeriesName, while most other series tests use the
        ' strSeries parameter. The two are separate inputs and are not compared with each other.
        If SourceWindow.SeriesName = "Heritage Series" Or SourceWindow.SeriesName = "Ultra Series" Or SourceWindow.SeriesName = "Classic Series" Then blnIsHeritageUltraClassic = True
        blnIsLatitudeOrWindquestSeries = False
        ' blnIsLatitudeOrWindquestSeries is set only for "Latitude Series" and
        ' blnIsWindquestSeries only for "Windquest Series". The Glass Only rule ORs the two flags,
        ' so either series takes that branch.
        If SourceWindow.SeriesName = "Latitude Series" Then blnIsLatitudeOrWindquestSeries = True
        blnIsWindquestSeries = False
        If SourceWindow.SeriesName = "Windquest Series" Then blnIsWindquestSeries = True
        blnIsLinealBulkParts = CC_IsLinealBulkParts(SourceWindow)
        blnIsLinealInteriorCasing = CC_IsLinealInteriorCasing(SourceWindow)
        blnIsLinealExteriorCasing = CC_IsLinealExteriorCasing(SourceWindow)
        blnIsLinealGlazingBead = CC_IsLinealGlazingBead(SourceWindow)
        blnIsPDLKit = CC_IsExteriorPDLKit(SourceWindow)
        blnIsComponentPartsExtCasing = CC_IsComponentPartsExtCasing(SourceWindow)
        blnIsComponentPartsIntCasing = CC_IsComponentPartsIntCasing(SourceWindow)
        blnIsComponentParts = CC_IsComponentParts(SourceWindow)
        blnIsComponentPartsHardware = CC_IsComponentPartsHardware(SourceWindow)
        blnIsComponentPartsWeatherstrip = CC_IsComponentPartsWeatherstrip(SourceWindow)
        blnIsComponentPartsGlazingBead = CC_IsComponentPartsGlazingBead(SourceWindow)
        blnIsComponentPartsFrame = CC_IsComponentPartsFrameComponents(SourceWindow)
        blnIsComponentPartsSash = CC_IsComponentPartsSashComponents(SourceWindow)

        ' The storm window answer is used twice: in the combination region just below and again
        ' inside the frame region, where it calls ValidateColorAnswersFromTable on ComboColor a
        ' second time with the frame finish.
        strStormWdwCombo = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Storm Window Combination", True)
#End Region
#Region "         Exterior Combo Color - One Color in Multiple Finishes "
        '**********************************************************************************
        '*************EXTERIOR COMBO COLOR (UNIT CONFIG ONLY) COLORS SHOULD BE THE SAME FOR SASH, FRAME, BAR
        '************THE SHOWING OF THESE COLORS WILL BE CONTROLLED/GATED BY THE EXTERIOR ITEM COLOR RULES
        '*************************************************************************************************
        If strStormWdwCombo = "Yes" Or strUnitType = "Combination Only" Then
            ' ComboColor is the only question in this region that is tested for Nothing before
            ' use. It is shown for a storm combination or a "Combination Only" unit, using the
            ' "Polyester" table for Classic Series and the "70% Fluoropolymer" table for every
            ' other series.
            If Not ComboColor Is Nothing Then
                ComboColor.Visible = True
                If strSeries = "Classic Series" Then
                    Call ValidateColorAnswersFromTable(SourceWindow, "Polyester", ComboColor)
                    'Hartford Green is hidden for complete units and mull kits unless the window is a field service window.
                    If Not CC_IsFieldService(SourceWindow) Then
                        ' The lookup is tested for Nothing before use. Hartford Green stays
                        ' visible for field service windows and for every unit type other than
                        ' Complete Unit and Mull Kit.
                        If Not ComboColor.Answers("Hartford Green") Is Nothing Then
                            If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Then
                                ComboColor.Answers("Hartford Green").Visible = False
                            End If
                        End If
                    End If
                Else
                    Call ValidateColorAnswersFromTable(SourceWindow, "70% Fluoropolymer", ComboColor)
                End If
            End If
        End If
        ' The approval questions below come into play only when the combination color's back-end
        ' value is "Custom" and CC_IsInternal is true. The approver, comment and addon questions
        ' are shown only when the approval answer is "Yes".
        If GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Combination Color", True) = "Custom" Then
            strComboColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Combination Color", True)
            If CC_IsInternal(SourceWindow) Then
                If Not CustomComboColorApproval Is Nothing Then
                    CustomComboColorApproval.Visible = True
                    ' The approval answer is read as a back-end value, but the approver is taken
                    ' from CustomCombinationColorApprovedBy.CurrentStringValue. Both are read
                    ' before any visibility is changed.
                    strComboColorApproval = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Custom Combination Color Approval", True)
                    If Not (CustomCombinationColorApprovedBy Is Nothing) Then
                        strApprovedBy = CustomCombinationColorApprovedBy.CurrentStringValue
                        'Check if answer is yes or there is a value selected before making it visible
                        If strComboColorApproval = "Yes" Then
                            CustomCombinationColorApprovedBy.Visible = True
                            'make the noted by uneditable
                            CustomCombinationColorApprovedBy.Locked = True
                            CustomCombinationColorApprovedBy.CommonLocked = CommonLock.Locked
                            ' The user and time stamp are written only when the field is empty.
                            ' Running the validation again therefore keeps the first stamp, and
                            ' the lock set just above stops the user from editing it.
                            If strApprovedBy = "" Then
                                'default user and default value with a current date-time stamp()
                                CustomCombinationColorApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                            End If
                            'Make the comments visible
                            CustomCombinationColorApprovalComments.Visible = True
                            ' The approval comments stay editable, unlike the approver field, and
                            ' both addon questions are shown together with them.
                            CustomCombinationColorApprovalComments.Locked = False
                            CustomCombinationColorApprovalComments.CommonLocked = CommonLock.Unlocked
                            CustomCombinationColorListAddon.Visible = True
                            CustomCombinationColorShipListAddon.Visible = True

                            If strComboColor = "1st Custom Color" Then
                                FirstCustomExteriorMilenixColorCode.Visible = True
                            End If
                            If strComboColor = "2nd Custom Color" Then
                                SecondCustomExteriorMilenixColorCode.Visible = True
                            End If
                            If strComboColor = "3rd Custom Color" Then
                                ThirdCustomExteriorMilenixColorCode.Visible = True
                            End If
                            If strComboColor = "4th Custom Color" Then
                                FourthCustomExteriorMilenixColorCode.Visible = True
                            End If
                            If strComboColor = "5th Custom Color" Then
                                FifthCustomExteriorMilenixColorcode.Visible = True
                            End If
                        End If
                    End If
                End If
            End If
        End If

#End Region
#Region "         Exterior Sash Color (Exterior Color) "

        ' Only the listed finishes produce a sash color here. "Unfinished" has its own case for
        ' the bar color. Any other finish, for example a primed one, leaves the sash and bar
        ' questions untouched in this region.
        Select Case strExteriorSashFinish
            Case "K-Kron2", "Anodized", "Polyester", "70% Fluoropolymer", "Stained", "Mica 70% Fluoropolymer", "Stain with Double Coat Sealer", "Painted", "Stain with Clear Top Coat", "High Performance Clear", "Custom Latex"
                If strSidelite = "Yes" Then
                    If Not ExteriorColor Is Nothing Then
                        ExteriorColor.Visible = True
                        Call ValidateColorAnswersFromTable(SourceWindow, strExteriorSashFinish, ExteriorColor)
                    End If
                    ' In VB, And binds tighter than Or, so this reads as exterior door Or swinging
                    ' transom Or (Ultra Series And sliding door or sliding transom). An exterior
                    ' door gets the "Forgent" table in any series, while a sliding door gets it
                    ' only in Ultra Series. The call comes after the finish table call on the same
                    ' question.
                    If blnIsExteriorDoor Or blnIsFSCTransom Or strSeries = "Ultra Series" And (blnIsFSCSliding Or blnIsSlidingTransom) Then Call ValidateColorAnswersFromTable(SourceWindow, "Forgent", ExteriorColor)
                    ' A selected Hartford Green is first moved to "Undecided", when that answer
                    ' exists, and only then hidden, so the question does not keep a hidden answer
                    ' as its current one. Example: a Polyester sash that is not field service and
                    ' has Hartford Green selected ends up on Undecided.
                    If strExteriorSashFinish = "Polyester" And Not CC_IsFieldService(SourceWindow) Then
                        If Not ExteriorColor.Answers("Hartford Green") Is Nothing Then
                            If Not ExteriorColor.CurrentAnswer Is Nothing AndAlso ExteriorColor.CurrentAnswer Is ExteriorColor.Answers("Hartford Green") Then
                                If Not ExteriorColor.Answers("Undecided") Is Nothing Then ExteriorColor.CurrentAnswer = ExteriorColor.Answers("Undecided")
                            End If
                            ExteriorColor.Answers("Hartford Green").Visible = False
                        End If
                    End If

                    ' The five custom color answers are hidden for a Polyester sash unless the
                    ' window is field service. Unlike Hartford Green, these lookups are not tested
                    ' for Nothing, so the table for this finish is expected to contain them.
                    If strExteriorSashFinish = "Polyester" And Not CC_IsFieldService(SourceWindow) Then
                        ExteriorColor.Answers("1st Custom Color").Visible = False
                        ExteriorColor.Answers("2nd Custom Color").Visible = False
                        ExteriorColor.Answers("3rd Custom Color").Visible = False
                        ExteriorColor.Answers("4th Custom Color").Visible = False
                        ExteriorColor.Answers("5th Custom Color").Visible = False
                    End If
                Else
                    ' This path runs when colors are not matched and fills the separate sash
                    ' question. The ElseIf order matters. Complete units and mull kits that are
                    ' not direct set take the finish table, except fiberglass stained sashes,
                    ' which fall through to the "Stained-FG" tables below.
                    If (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit") And blnIsDirectSet = False And Not (strSashMaterial = "Fiberglass" And strExteriorSashFinish = "Stained") Then ' 10/11/2007 - Eliminate setting Lucus Ash/Corriente as the color array; this is not a valid series/material/finish combo
                        ExteriorSashColor.Visible = True
                        ValidateColorAnswersFromTable(SourceWindow, strExteriorSashFinish, ExteriorSashColor)
                        If strExteriorSashFinish = "Polyester" And Not CC_IsFieldService(SourceWindow) Then
                            If Not ExteriorSashColor.Answers("Hartford Green") Is Nothing Then
                                If Not ExteriorSashColor.CurrentAnswer Is Nothing AndAlso ExteriorSashColor.CurrentAnswer Is ExteriorSashColor.Answers("Hartford Green") Then
                                    If Not ExteriorSashColor.Answers("Undecided") Is Nothing Then ExteriorSashColor.CurrentAnswer = ExteriorSashColor.Answers("Undecided")
                                End If
                                ExteriorSashColor.Answers("Hartford Green").Visible = False
                            End If
                        End If
                        If strExteriorSashFinish = "Polyester" And Not CC_IsFieldService(SourceWindow) Then
                            ExteriorSashColor.Answers("1st Custom Color").Visible = False
                            ExteriorSashColor.Answers("2nd Custom Color").Visible = False
                            ExteriorSashColor.Answers("3rd Custom Color").Visible = False
                            ExteriorSashColor.Answers("4th Custom Color").Visible = False
                            ExteriorSashColor.Answers("5th Custom Color").Visible = False

                        End If
                        ' Unlike the similar line for ExteriorColor, the parentheses here limit
                        ' the Ultra Series case to blnIsFSCSliding, so a sliding door transom does
                        ' not get "Forgent" on the sash question.
                        If blnIsExteriorDoor Or blnIsFSCTransom Or (strSeries = "Ultra Series" And blnIsFSCSliding) Then Call ValidateColorAnswersFromTable(SourceWindow, "Forgent", ExteriorSashColor)
                    ElseIf strSashMaterial = "Fiberglass" And strExteriorSashFinish = "Stained" And Not blnIsNewPanels Then
                        ExteriorSashColor.Visible = True
                        ValidateColorAnswersFromTable(SourceWindow, "Stained-FG", ExteriorSashColor)
                    ElseIf strSashMaterial = "Fiberglass" And strExteriorSashFinish = "Stained" And blnIsNewPanels Then
                        ExteriorSashColor.Visible = True
                        ValidateColorAnswersFromTable(SourceWindow, "Stained-FG2014", ExteriorSashColor)
                    ElseIf strUnitType = "Component Part Kit" And strComponentPartType = "Saddle Only" And (strExteriorSashFinish = "K-Kron2" Or strExteriorSashFinish = "Painted") Then
                        ExteriorSashColor.Visible = True
                        ValidateColorAnswersFromTable(SourceWindow, strExteriorSashFinish, ExteriorSashColor)
                    ElseIf (blnIsExteriorDoor Or blnIsFSCSliding) And (strUnitType = "Sash Only" Or strUnitType = "Astragal Only") Then
                        ExteriorSashColor.Visible = True
                        ValidateColorAnswersFromTable(SourceWindow, "Forgent", ExteriorSashColor)
                    ElseIf strUnitType = "Sash Only" Or strUnitType = "Astragal Only" Or strUnitType = "Stationary Astragal Only" Then
                        ExteriorSashColor.Visible = True
                        ValidateColorAnswersFromTable(SourceWindow, strExteriorSashFinish, ExteriorSashColor)
                    ElseIf strUnitType = "Component Part Kit" And strComponentPartType = "Sash Components" And strExteriorSashFinish = "Stained" Then
                        ExteriorSashColor.Visible = True
                        ValidateColorAnswersFromTable(SourceWindow, "Stained", ExteriorSashColor)
                    End If
                    ' Performance Divided Lites bars take the sash finish table, so the bar colors
                    ' offered follow the sash finish when colors are not matched.
                    If GetGrilleAppBackEndValue(SourceWindow) = "Performance Divided Lites" Then
                        ExteriorBarColor.Visible = True
                        ValidateColorAnswersFromTable(SourceWindow, strExteriorSashFinish, ExteriorBarColor) 'should be consistent with frame and sash elements if specified
                        If strExteriorSashFinish = "Polyester" And Not CC_IsFieldService(SourceWindow) Then
                            If Not ExteriorBarColor.Answers("Hartford Green") Is Nothing Then
                                ' The Hartford Green answer is reset to Undecided for any unit
                                ' type, but Hartford Green and the five custom colors are hidden
                                ' only for Complete Unit and Mull Kit.
                                If Not ExteriorBarColor.CurrentAnswer Is Nothing AndAlso ExteriorBarColor.CurrentAnswer Is ExteriorBarColor.Answers("Hartford Green") Then
                                    If Not ExteriorBarColor.Answers("Undecided") Is Nothing Then ExteriorBarColor.CurrentAnswer = ExteriorBarColor.Answers("Undecided")
                                End If
                                If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Then
                                    ExteriorBarColor.Answers("Hartford Green").Visible = False
                                    ExteriorBarColor.Answers("1st Custom Color").Visible = False
                                    ExteriorBarColor.Answers("2nd Custom Color").Visible = False
                                    ExteriorBarColor.Answers("3rd Custom Color").Visible = False
                                    ExteriorBarColor.Answers("4th Custom Color").Visible = False
                                    ExteriorBarColor.Answers("5th Custom Color").Visible = False
                                End If
                            End If
                        End If
                    End If
                End If
            ' An unfinished sash gets a bar color only when the grille has Performance Divided
            ' Lites and "Wood Exterior Bar" is "No". That bar then uses the "K-Kron2" table.
            Case "Unfinished"
                If GetGrilleAppBackEndValue(SourceWindow) = "Performance Divided Lites" Then
                    ' This overload reads from SourceWindow.Grilleapp with no question group name,
                    ' unlike the other reads, which name a group on the window.
                    strWoodExteriorBar = GetQuestionCurrentBackEndValue(SourceWindow.Grilleapp, "Wood Exterior Bar", True)
                    'SPLIT PER THE COLOR STANDARDS RESOURCE
                    If strWoodExteriorBar = "No" Then
                        ExteriorBarColor.Visible = True
                        ValidateColorAnswersFromTable(SourceWindow, "K-Kron2", ExteriorBarColor) 'only k-kron available for no sanding
                    End If
                End If
        End Select
#End Region
#Region "         Exterior Frame Color (Exterior Color) "
        '*************************************************************************************************
        'MUST BELOW HERE TO SHOW THE EXTERIOR COLOR FOR BOTH FRAME AND SASH
        'THATS WHY WE SHARE THE EXTERIOR COLOR VARIABLE HERE TO SHOW IF ANY ITEM IS NOT MATCHING 
        '                                                        (FINISH OR COLOR TYPE)
        'GROUND RULE 1 : COLOR MATCHING ALL = YES SHOW ONLY THE EXTERIOR COLOR (SHOW ALL ITEMS FOR EACH 
        '                                   FINISH BUT THEY WILL NOT BE ENTERABLE - THEY HAVE TO MATCH)
        '*************************************************************************************************
        Select Case strExteriorFrameFinish
            ' The frame region runs only when colors are not matched ("Match All Exterior Colors"
            ' is anything other than "Yes", including empty). It uses the same finish list as the
            ' sash region.
            Case "K-Kron2", "Anodized", "Polyester", "70% Fluoropolymer", "Stained", "Mica 70% Fluoropolymer", "Stain with Double Coat Sealer", "Painted", "Stain with Clear Top Coat", "High Performance Clear", "Custom Latex"
                'WQ-215 frame color visibility condition
                If strSidelite <> "Yes" Then
                    ExteriorFrameColor.Visible = True
                    ValidateColorAnswersFromTable(SourceWindow, strExteriorFrameFinish, ExteriorFrameColor)
                    ' Unlike the sash rule, here Hartford Green is reset and hidden only for
                    ' Complete Unit and Mull Kit. Example: a Polyester "Frame Only" unit keeps
                    ' Hartford Green on the frame question.
                    If (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit") And strExteriorFrameFinish = "Polyester" And Not CC_IsFieldService(SourceWindow) Then
                        If Not ExteriorFrameColor.Answers("Hartford Green") Is Nothing Then
                            If Not ExteriorFrameColor.CurrentAnswer Is Nothing AndAlso ExteriorFrameColor.CurrentAnswer Is ExteriorFrameColor.Answers("Hartford Green") Then
                                If Not ExteriorFrameColor.Answers("Undecided") Is Nothing Then ExteriorFrameColor.CurrentAnswer = ExteriorFrameColor.Answers("Undecided")
                            End If
                            ExteriorFrameColor.Answers("Hartford Green").Visible = False
                        End If
                    End If
                    ' This has the same precedence as the sash line: the Ultra Series test covers
                    ' only the sliding door and sliding transom flags, while an exterior door or
                    ' swinging transom always gets "Forgent".
                    If blnIsExteriorDoor Or blnIsFSCTransom Or strSeries = "Ultra Series" And (blnIsFSCSliding Or blnIsSlidingTransom) Then Call ValidateColorAnswersFromTable(SourceWindow, "Forgent", ExteriorFrameColor)
                    ' The casing answers come from SourceWindow.ParentWrapping, not from the
                    ' window itself, and are read only for Heritage, Ultra and VistaLuxe
                    ' Collection.
                    If strSeries = "Heritage Series" Or strSeries = "Ultra Series" Or strSeries = "VistaLuxe Collection" Then
                        strExteriorCasing = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
                        strCasingAnswer = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True)
                        ' The casing color is shown only when there is real casing. "No Casing",
                        ' "Casing Prep Only" and an empty answer all leave CasingExteriorColor as
                        ' it was.
                        If strExteriorCasing <> "No Casing" And strExteriorCasing <> "Casing Prep Only" And strExteriorCasing <> "" Then
                            CasingExteriorColor.Visible = True
                            If strSeries = "Heritage Series" Then
                                If blnIsComponentPartsExtCasing = False And strCasingAnswer = "Yes" Then
                                    ' All casing answers are hidden first, and only the one named
                                    ' like the current frame color is shown again, so applied
                                    ' Heritage casing can only match the frame. If no answer has
                                    ' that name, the casing question is left with no visible
                                    ' answers.
                                    Call CasingExteriorColor.HideAllAnswers()
                                    'gets the current answer of exterior frame to get visibilty set
                                    strFrameColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Color", False)
                                    If Not CasingExteriorColor.Answers(strFrameColor) Is Nothing Then CasingExteriorColor.Answers(strFrameColor).Visible = True
                                ElseIf blnIsComponentPartsExtCasing = False And strCasingAnswer = "No" Then
                                    strCasingColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Frame Color", False)
                                    If Not CasingExteriorColor.Answers(strCasingColor) Is Nothing Then CasingExteriorColor.Answers(strCasingColor).Visible = True
                                ElseIf blnIsComponentPartsExtCasing Then
                                    ExteriorFrameColor.Visible = False
                                    ValidateColorAnswersFromTable(SourceWindow, strExteriorFrameFinish, CasingExteriorColor)
                                End If
                            Else
                                ' Heritage excepted, the casing uses its own finish answer, with
                                ' the same "Forgent" precedence as the frame line above, except
                                ' that sliding transoms are not included.
                                ValidateColorAnswersFromTable(SourceWindow, strExteriorCasingFinish, CasingExteriorColor)
                                If blnIsExteriorDoor Or blnIsFSCTransom Or strSeries = "Ultra Series" And blnIsFSCSliding Then Call ValidateColorAnswersFromTable(SourceWindow, "Forgent", CasingExteriorColor)
                            End If
                        End If
                    End If
                    ' This is a second call on ComboColor, made after the call in the combination
                    ' region, using the frame finish instead of the series table.
                    If strStormWdwCombo = "Yes" Then
                        If Not ComboColor Is Nothing Then
                            ComboColor.Visible = True
                            ValidateColorAnswersFromTable(SourceWindow, strExteriorFrameFinish, ComboColor)
                            If strExteriorFrameFinish = "Polyester" And Not CC_IsFieldService(SourceWindow) Then
                                If Not ComboColor.Answers("Hartford Green") Is Nothing Then
                                    If Not ComboColor.CurrentAnswer Is Nothing AndAlso ComboColor.CurrentAnswer Is ComboColor.Answers("Hartford Green") Then
                                        If Not ComboColor.Answers("Undecided") Is Nothing Then ComboColor.CurrentAnswer = ComboColor.Answers("Undecided")
                                    End If
                                    If strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Then
                                        ComboColor.Answers("Hartford Green").Visible = False
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If
        End Select
#End Region
#Region "         Exterior Bar Color (Exterior Color) "

        ' This list leaves out "High Performance Clear" and "Custom Latex", so those bar finishes
        ' do not show the bar color here.
        Select Case strExteriorBarFinish
            Case "K-Kron2", "Anodized", "Polyester", "70% Fluoropolymer", "Stained", "Mica 70% Fluoropolymer", "Stain with Double Coat Sealer", "Painted", "Stain with Clear Top Coat"
                If strSidelite <> "Yes" Then
                    ExteriorBarColor.Visible = True
                    ValidateColorAnswersFromTable(SourceWindow, strExteriorBarFinish, ExteriorBarColor)
                End If
        End Select
#End Region
#Region "         Exterior Bar Color Constraints "
        ' The grouping reads (Fiberglass sash And finish in the first list) Or finish is 70% or
        ' Mica 70% Fluoropolymer, and then also requires Performance Divided Lites. Example: a
        ' wood sash with a 70% Fluoropolymer bar and PDL shows the bar, while a wood sash with a
        ' K-Kron2 bar does not. This check ignores "Match All Exterior Colors".
        If (strSashMaterial = "Fiberglass" And (strExteriorBarFinish = "70% Fluoropolymer" Or strExteriorBarFinish = "K-Kron2" Or strExteriorBarFinish = "Painted" Or strExteriorBarFinish = "Anodized" Or strExteriorBarFinish = "Mica 70% Fluoropolymer" Or strExteriorBarFinish = "Stain with Double Coat Sealer" Or strExteriorBarFinish = "Stain with Clear Top Coat") Or (strExteriorBarFinish = "70% Fluoropolymer" Or strExteriorBarFinish = "Mica 70% Fluoropolymer")) AndAlso GetGrilleAppBackEndValue(SourceWindow) = "Performance Divided Lites" Then
            ExteriorBarColor.Visible = True
            ValidateColorAnswersFromTable(SourceWindow, strExteriorBarFinish, ExteriorBarColor)
        End If

        ' This runs after every earlier bar rule. For these primed, unfinished or clear bar
        ' finishes with PDL, it hides the bar color even if an earlier region showed it.
        If GetGrilleAppBackEndValue(SourceWindow) = "Performance Divided Lites" AndAlso (strExteriorBarFinish = "Primed Latex" Or strExteriorBarFinish = "KP2 Primed" Or strExteriorBarFinish = "Unfinished" Or strExteriorBarFinish = "Primed" Or strExteriorBarFinish = "Double Coat Clear") Then
            ExteriorBarColor.Visible = False
        End If

#End Region
#Region "         Vinyl/4500 Visibility Control and other Constraints "
        'GROUND RULE 1 : COLOR MATCHING ALL = YES SHOW ONLY THE EXTERIOR COLOR (VINYL 3 SERIES COLORS OR VINYL)
        'GROUND RULE 2 : ANY ITEM COLOR DOES NOT MATCH; GO TO THE DIFFERENT OR ADDITIONAL EXTERIOR COLOR TO CHOOSE FROM	
        '          THIS GROUND RULE THE FINISH WILL NOT BE ENTERABLE - THEY HAVE TO BE MATCHED IN THE TABLE FOR EACH FINISH
        '*************************************************************************************************

        ' color question visibiltiy formatting
        If blnIsVinyl = True And blnIs4500 = False Then
            ExteriorColor.Visible = True
            ValidateColorAnswersFromTable(SourceWindow, "Vinyl", ExteriorColor)
            ExteriorColor.HideAllAnswers()
            ExteriorColor.Answers("Beige").Visible = True
            ExteriorColor.Answers("White").Visible = True
        ElseIf blnIs4500 = True And blnIsFSCSliding = False And blnIsSlidingTransom = False And _
                   (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or _
                    strUnitType = "Frame Only" Or strUnitType = "Sash Only" Or _
                    strUnitType = "Sill Only" Or (strUnitType = "Screen Only" And _
                    strScreenTrack = "Yes")) Then
            ExteriorColor.Visible = True
            ValidateColorAnswersFromTable(SourceWindow, "4500", ExteriorColor)
            ExteriorColor.Visible = False
        End If
        ' remove color q for parts unless it is a stand alone panel insert
        If strSeries = "Parts" Then
            ExteriorColor.Visible = False
            If CC_IsStandAloneComponentPartsPanelInsert(SourceWindow) Then
                Select Case strExteriorFinish
                    Case "Anodized", "Polyester", "70% Fluoropolymer", "Stained", "Mica 70% Fluoropolymer", "Stain with Double Coat Sealer", "Painted", "Stain with Clear Top Coat", "K-Kron2"
                        ExteriorColor.Visible = True
                        ValidateColorAnswersFromTable(SourceWindow, strExteriorFinish, ExteriorColor)
                End Select
            End If
        End If

        ' Ultra Series component casing takes the casing finish table, unless the casing finish
        ' answer is empty.
        If blnIsComponentPartsExtCasing And strSeries = "Ultra Series" And Not strExteriorCasingFinish = "" Then
            ValidateColorAnswersFromTable(SourceWindow, strExteriorCasingFinish, CasingExteriorColor)

        End If
        ' remove color q for screen component parts with no screen track
        If strUnitType = "Screen Only" And Not (blnIs4500 = True And strScreenTrack = "Yes") Or strUnitType = "Jambliner Only" Then
            ExteriorColor.Visible = False
            ExteriorFrameColor.Visible = False
        End If

        ' Glass Only units never show a bar color, and ExteriorBarColor is the one question here
        ' that is tested for Nothing.
        If strUnitType = "Glass Only" Then
            If Not ExteriorBarColor Is Nothing Then
                ExteriorBarColor.Visible = False
            End If
            ' The sash color is shown again for a fiberglass sash that has a saddle and is not
            ' unfinished.
            If strSashMaterial = "Fiberglass" And Not strSaddleMaterial = "None" And Not strExteriorSashFinish = "Unfinished" Then
                ExteriorSashColor.Visible = True
            End If
            ' Heritage, Ultra and Classic always hide ExteriorColor for glass only. Latitude and
            ' Windquest hide it only when the glazing bead is "Not Included".
            If blnIsHeritageUltraClassic Then
                ExteriorColor.Visible = False
            ElseIf (blnIsLatitudeOrWindquestSeries Or blnIsWindquestSeries) And strGlazingBead = "Not Included" Then
                ExteriorColor.Visible = False
            End If
        End If

        ' For component parts, the If/ElseIf order decides which rule applies, and only the first
        ' matching one runs. Hardware keeps ExteriorColor only for the listed parts. Kits that are
        ' none of the recognized casing, bead, weatherstrip, frame, sash or PDL kinds lose it.
        If blnIsComponentParts Then
            If blnIsComponentPartsHardware Then
                ' The literal "Sash Block 3""" stands for the text Sash Block 3" with a trailing
                ' inch mark, because a quote inside a VB string is doubled.
                If Not (strComponentPart = "Bumper" Or strComponentPart = "Screen Grommet" Or strComponentPart = "Patio Door Weep Cover" Or strComponentPart = "Sash Block 3""" Or strComponentPart = "Mounting Bracket" Or strComponentPart = "Bypass Handle" Or strComponentPart = "Pass Thru Kit") Then
                    ExteriorColor.Visible = False
                End If
            ElseIf Not blnIsComponentPartsExtCasing And Not blnIsComponentPartsGlazingBead And Not blnIsComponentPartsIntCasing And Not blnIsComponentPartsWeatherstrip And Not blnIsComponentPartsFrame And Not blnIsComponentPartsSash And Not blnIsPDLKit Then
                ExteriorColor.Visible = False
            ElseIf blnIsComponentPartsSash And strComponentPart = "Meeting Rail Rebar" Then
                ExteriorColor.Visible = False
            ElseIf blnIsPDLKit And Not strExteriorBarFinish = "" And Not strExteriorBarFinish = "Primed Latex" And Not strExteriorBarFinish = "Solid Copper" And Not strExteriorBarFinish = "KP2 Primed" And Not strExteriorBarFinish = "Unfinished" And Not strExteriorBarFinish = "Primed" And Not strExteriorBarFinish = "Double Coat Clear" Then
                ExteriorBarColor.Visible = True
                If strExteriorBarFinish = "70% Fluoropolymer" Or strExteriorBarFinish = "K-Kron2" Or strExteriorBarFinish = "Painted" Then
                    ValidateColorAnswersFromTable(SourceWindow, "PDLKIT", ExteriorBarColor)
                ElseIf strExteriorBarFinish = "Anodized" Or strExteriorBarFinish = "Mica 70% Fluoropolymer" Or strExteriorBarFinish = "Stain with Double Coat Sealer" Then
                    ValidateColorAnswersFromTable(SourceWindow, strExteriorBarFinish, ExteriorBarColor)
                End If
            ElseIf blnIsPDLKit And blnIs4500 Then
                ExteriorColor.Visible = True
                ValidateColorAnswersFromTable(SourceWindow, "4500", ExteriorColor)
                ExteriorColor.Visible = False
            End If
            ' Ultra component casing kits swap the frame question for the casing question. This
            ' runs after the casing table call outside this block.
            If Not ExteriorColor Is Nothing Then
                If blnIsComponentPartsExtCasing AndAlso strSeries = "Ultra Series" Then
                    ExteriorFrameColor.Visible = False
                    CasingExteriorColor.Visible = True
                End If
            End If
        End If

        ' Lineal bulk parts keep ExteriorColor only for exterior casing, interior casing or
        ' glazing bead. Interior casing is narrowed further below.
        If blnIsLinealBulkParts = True Then
            If blnIsLinealExteriorCasing = False And blnIsLinealInteriorCasing = False And blnIsLinealGlazingBead = False Then ExteriorColor.Visible = False
            If blnIsLinealInteriorCasing Then
                strInteriorCasingOption = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True)
                ' Interior casing keeps the exterior color only for "Drywall Receptor", "Frame
                ' Expander", or any option whose text contains "Mull Cover".
                If strInteriorCasingOption <> "Drywall Receptor" And strInteriorCasingOption <> "Frame Expander" And Not strInteriorCasingOption.Contains("Mull Cover") Then
                    ExteriorColor.Visible = False
                End If
            End If
        End If

        ' Ultra Series exterior and sliding doors keep only the first custom color on the
        ' exterior, frame and sash questions. These lookups are not tested for Nothing.
        If (blnIsExteriorDoor = True Or blnIsFSCSliding = True) And strSeries = "Ultra Series" Then
            ExteriorColor.Answers("2nd Custom Color").Visible = False
            ExteriorColor.Answers("3rd Custom Color").Visible = False
            ExteriorColor.Answers("4th Custom Color").Visible = False
            ExteriorColor.Answers("5th Custom Color").Visible = False
            ExteriorFrameColor.Answers("2nd Custom Color").Visible = False
            ExteriorFrameColor.Answers("3rd Custom Color").Visible = False
            ExteriorFrameColor.Answers("4th Custom Color").Visible = False
            ExteriorFrameColor.Answers("5th Custom Color").Visible = False
            ExteriorSashColor.Answers("2nd Custom Color").Visible = False
            ExteriorSashColor.Answers("3rd Custom Color").Visible = False
            ExteriorSashColor.Answers("4th Custom Color").Visible = False
            ExteriorSashColor.Answers("5th Custom Color").Visible = False
        End If
#End Region

        'CGI Color Option
        If CC_IsCGImyQ(SourceWindow) = True Then
            blnIsCGImyQPanelOnly = CC_IsCGImyQPanelOnly(SourceWindow)
            strpetportal_Question = GetQuestionCurrentBackEndValue(SourceWindow, "myQ Pet Portal", "Please select a door panel construction", True)
            strRequiredColorSelection = GetQuestionCurrentBackEndValue(SourceWindow, "myQ Pet Portal", "What color would you like for the door EXTERIOR?", True)

            ' String.Contains is ordinal and case-sensitive. "Extruded" is tested first, so a
            ' construction answer that contains both words takes the extruded path.
            If strpetportal_Question.Contains("Extruded") Then
                If Not blnIsCGImyQPanelOnly Then
                    If Not ExteriorColor Is Nothing Then
                        ExteriorColor.SetCurrentAnswer(strRequiredColorSelection)
                        ExteriorColor.AnsweredBy = AnsweredBy.User
                    End If
                ElseIf blnIsCGImyQPanelOnly = True Then
                    ' For an extruded panel-only unit, only the sash question is set, and
                    ' ExteriorColor is left as it was.
                    If Not ExteriorSashColor Is Nothing Then
                        ExteriorSashColor.SetCurrentAnswer(strRequiredColorSelection)
                        ExteriorSashColor.AnsweredBy = AnsweredBy.User
                    End If
                End If
            ElseIf strpetportal_Question.Contains("Fiberglass") Then
                ' For fiberglass construction, the frame color is set unless the unit is panel
                ' only. The sash color is set in both cases.
                If blnIsCGImyQPanelOnly = False Then
                    If Not ExteriorFrameColor Is Nothing Then
                        ExteriorFrameColor.SetCurrentAnswer(strRequiredColorSelection)
                        ExteriorFrameColor.AnsweredBy = AnsweredBy.User
                    End If
                End If
                If Not ExteriorSashColor Is Nothing Then
                    ExteriorSashColor.SetCurrentAnswer(strRequiredColorSelection)
                    ExteriorSashColor.AnsweredBy = AnsweredBy.User
                End If
            End If
        End If

        'all exterior type colors could change. So, need to check.
        ValidateCurrentQuestion(ExteriorColor, SourceWindow)
        ' These three questions are validated before the group pass below, which reads the same
        ' three questions' back-end values from every window, this one included.
        ValidateCurrentQuestion(ExteriorFrameColor, SourceWindow)
        ValidateCurrentQuestion(CasingExteriorColor, SourceWindow)

#Region "         Make all of the commonly locked question have the same color as the rest of the "
        ' PKC-282 and PKC-283 prevent infinite loop, if Part then skip
        If strSeries <> "Parts" Then
            Dim strExteriorSashColor As String
            Dim strExteriorFrameColor As String
            Dim strExteriorCasingColor As String
            Dim allSW As WeltaRia.WindowGroup
            Dim sw As WeltaRia.Windowset
            Dim aw As WeltaRia.Window
            Dim strGroupOwnerExteriorColor As String = ""
            Dim strGroupOwnerExteriorCasingColor As String = ""

            ' The group pass needs a windowset and a window group. allSW serves only for the
            ' Nothing test, and the loop walks ParentWindowGroup.WindowSets directly, visiting
            ' every window in collection order, including SourceWindow.
            If Not SourceWindow.ParentWindowset Is Nothing Then
                allSW = DirectCast(SourceWindow.ParentWindowset.ParentWindowGroup, WindowGroup)
                If Not allSW Is Nothing Then

                    For Each sw In SourceWindow.ParentWindowset.ParentWindowGroup.WindowSets
                        For Each aw In sw.Windows
                            ' The values are read fresh for each window, so an answer set on an
                            ' earlier window in this loop is seen when that window's own turn
                            ' comes.
                            strExteriorSashColor = GetQuestionCurrentBackEndValue(aw, "Species-Finish-Color", "Exterior Color", True)
                            strExteriorFrameColor = GetQuestionCurrentBackEndValue(aw, "Species-Finish-Color", "Exterior Frame Color", True)
                            strExteriorCasingColor = GetQuestionCurrentBackEndValue(aw, "Species-Finish-Color", "Exterior Casing/Accessories Color", True)

                            ' The first window with an exterior color becomes the group owner.
                            ' Every other window in the group gets the exterior color of the group owner
                            ' and the question is locked.
                            If strGroupOwnerExteriorColor = "" Then
                                If strExteriorSashColor <> "" Then
                                    strGroupOwnerExteriorColor = strExteriorSashColor
                                    aw.QuestionGroups("Species-Finish-Color").Questions("Exterior Color").CommonLocked = CommonLock.Unlocked
                                Else
                                    strGroupOwnerExteriorColor = strExteriorFrameColor
                                    aw.QuestionGroups("Species-Finish-Color").Questions("Exterior Frame Color").CommonLocked = CommonLock.Unlocked
                                End If
                            Else
                                ' Followers copy the owner's color into Exterior Color when that
                                ' question is visible, otherwise into Exterior Frame Color. Each
                                ' follower is then locked with CommonLocked Inherited, which sets
                                ' them apart from the owner's Unlocked question.
                                If strGroupOwnerExteriorColor <> "" Then
                                    If aw.QuestionGroups("Species-Finish-Color").Questions("Exterior Color").Visible = True Then
                                        aw.QuestionGroups("Species-Finish-Color").Questions("Exterior Color").SetCurrentAnswer(strGroupOwnerExteriorColor)
                                        aw.QuestionGroups("Species-Finish-Color").Questions("Exterior Color").Locked = True
                                        aw.QuestionGroups("Species-Finish-Color").Questions("Exterior Color").CommonLocked = CommonLock.Inherited
                                    Else
                                        aw.QuestionGroups("Species-Finish-Color").Questions("Exterior Frame Color").SetCurrentAnswer(strGroupOwnerExteriorColor)
                                        aw.QuestionGroups("Species-Finish-Color").Questions("Exterior Frame Color").Locked = True
                                        aw.QuestionGroups("Species-Finish-Color").Questions("Exterior Frame Color").CommonLocked = CommonLock.Inherited
                                    End If
                                End If
                            End If

                            ' The first window with an exterior casing color becomes the group owner.
                            ' Every other window in the group gets the exterior casing color of the group owner
                            ' and the question is locked.
                            If strGroupOwnerExteriorCasingColor = "" Then
                                If strExteriorCasingColor <> "" Then
                                    strGroupOwnerExteriorCasingColor = strExteriorCasingColor
                                    aw.QuestionGroups("Species-Finish-Color").Questions("Exterior Casing/Accessories Color").CommonLocked = CommonLock.Unlocked
                                End If
                            ElseIf strGroupOwnerExteriorCasingColor <> "" Then
                                ' The casing is locked only when SetCurrentAnswer returns True. A
                                ' follower whose casing answers have no match for the owner's
                                ' color stays editable.
                                If aw.QuestionGroups("Species-Finish-Color").Questions("Exterior Casing/Accessories Color").SetCurrentAnswer(strGroupOwnerExteriorCasingColor) Then
                                    aw.QuestionGroups("Species-Finish-Color").Questions("Exterior Casing/Accessories Color").Locked = True
                                    aw.QuestionGroups("Species-Finish-Color").Questions("Exterior Casing/Accessories Color").CommonLocked = CommonLock.Inherited
                                End If
                            End If
                        Next
                    Next
                End If
            End If
        End If
#End Region
        ' The remaining questions are validated after the group pass. The pass only changes the
        ' exterior, frame and casing questions, so these five are unaffected by it.
        ValidateCurrentQuestion(ExteriorSashColor, SourceWindow)
        ValidateCurrentQuestion(ComboColor, SourceWindow)
        ValidateCurrentQuestion(CustomComboColor, SourceWindow)
        ValidateCurrentQuestion(ExteriorBarColor, SourceWindow)
        ValidateCurrentQuestion(CustomCombinationColorApprovedBy, SourceWindow)


    End Sub
#End Region
End Class
