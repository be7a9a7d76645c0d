' Maps one window or door and a component part type to a short string that names a group of parts:
' a part code, a configuration path, a marker such as "ALL", "All" or "-", or an empty string.
' FilterComponentPart_GetGroupName branches once on strComponentPartType. Most branches classify
' SourceWindow through CSSharedFunctions predicates, its SeriesName and the back-end answers to
' its questions. The casing and extension-jamb branches instead scan every window in oSMG.WIDs and
' combine what they find. Each branch writes into _strStops, which is returned at the end, so
' within a branch the order of the If blocks decides which assignment wins, and Exit Select ends a
' branch early with whatever value _strStops holds.
Imports System.Math
Imports ZALDETIA.Components.ConfigAttributes
Imports ZALDETIA.ConfigAttributes.ExtendedAttributeDefinition
Imports ZALDETIA.ConfigAttributes.Tables
Imports WelleRio.Paradigm.EstimatorVSA.Common.CommonItem.Estimation.Frames.DoorFrames.Items.AdjustValues
Imports WelleRio
Imports WelleRio.Paradigm.EstimatorVSA.Common.CommonItem.Estimation.Frames.WindowFrames.Items

Partial Public Class WindowQuestionFiltering_Unit
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Returns the string chosen by the branch that matches strComponentPartType; a part type with
    ''' no matching Case returns the empty string _strStops starts with. oSMG is read only by the
    ''' "Exterior Casing/Accessories", "Interior Casing/Accessories" and "Extension Jambs" branches,
    ''' and strSpecialReturnType is only compared with "Service", inside the "Hardware" branch.
    ''' </summary>
    Public Function FilterComponentPart_GetGroupName(ByVal SourceWindow As WeltaRia.AWindow, _
                                                     ByVal oSMG As MullHelpers.SubMullGroup, _
                                                     ByVal strComponentPartType As String, _
                                                     Optional ByVal strSpecialReturnType As String = "") As String

        ' The "Hardware" branch uses this marker as its default, so a unit that matches no
        ' hardware rule returns "-" rather than an empty string.
        Const strNoFrame As String = "-"

        ' Every branch either assigns this or keeps the initial empty string, so the empty string
        ' is what the caller sees for any unmatched case.
        Dim _strStops As String = ""
        ' A local declared fresh on each call, so it starts empty every time the function runs;
        ' the "Stops" branch writes to it.
        Dim _strCompareStop As String = ""

        Dim bIsUser As Boolean = False

        ' Select Case runs only the first Case whose list contains the exact strComponentPartType
        ' text, so each call takes at most one branch.
        Select Case strComponentPartType
            Case "Hardware"

                ' Classification flags for the source unit. Below, they are tested in a fixed
                ' ElseIf order, so a unit for which several predicates are true is handled by the
                ' earliest matching branch only.
                Dim bIsDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
                Dim bIsSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(SourceWindow)

                Dim bIsDoubleSlider As Boolean = CSSharedFunctions.CC_IsDoubleSlider(SourceWindow)
                Dim bIsSingleSlider As Boolean = CSSharedFunctions.CC_IsSingleSlider(SourceWindow)
                Dim bIsTripleSlider As Boolean = CSSharedFunctions.CC_IsTripleSlider(SourceWindow)
                Dim bIsPictureSlider As Boolean = CSSharedFunctions.CC_IsPictureSlider(SourceWindow)

                Dim bIsCasement As Boolean = CSSharedFunctions.CC_IsCasement(SourceWindow)
                Dim bIsAwning As Boolean = CSSharedFunctions.CC_IsAwning(SourceWindow)
                Dim bIsBasementWindow As Boolean = CSSharedFunctions.CC_IsBasement(SourceWindow)
                Dim bIsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
                Dim bIsMultislide As Boolean = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
                Dim bIsDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
                Dim bIsFoldingDorWindow As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
                Dim bIsSpringScreenKit As Boolean = CSSharedFunctions.CC_IsSpringScreenConversionKit(SourceWindow)

                ' Series membership here is an exact comparison against SeriesName, unlike the
                ' "Frame Components" and "Sash Components" branches, which ask CC_IsUltra and
                ' CC_IsClassic.
                Dim bIsUltra As Boolean = (SourceWindow.SeriesName = "Ultra Series")
                Dim bIsClassic As Boolean = (SourceWindow.SeriesName = "Classic Series")
                Dim bIsHeritage As Boolean = (SourceWindow.SeriesName = "Heritage Series")
                Dim bIsOneWide1 As Boolean = CSSharedFunctions.CC_IsOneWide(SourceWindow)
                Dim bIsTwoWide1 As Boolean = CSSharedFunctions.CC_IsTwoWide(SourceWindow)
                Dim bIsThreeWide1 As Boolean = CSSharedFunctions.CC_IsThreeWide(SourceWindow)
                Dim bIsFourWide1 As Boolean = CSSharedFunctions.CC_IsFourWide(SourceWindow)
                Dim bIsVinyl1 As Boolean = CSSharedFunctions.CC_IsVinyl(SourceWindow)
                Dim bIsLatitude1 As Boolean = CSSharedFunctions.CC_IsLatitude(SourceWindow)
                Dim bIsWindquest1 As Boolean = CSSharedFunctions.CC_IsWindquest(SourceWindow)


                ' Answers to the unit's Hinging, Reverse Operation, Sub Unit Type and Model
                ' questions, read once and then compared as plain strings in the rules below.
                Dim strHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
                Dim strReverseOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Reverse Operation", True)
                Dim strSubUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
                Dim strUnitModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)

                ' Consulted only by the folding door or window rule further down.
                bIsUser = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)

                ' Seeds the "-" default so that every path below which sets nothing, such as a
                ' vinyl double-hung for which neither bIsLatitude1 nor bIsWindquest1 holds, still
                ' returns "-".
                _strStops = strNoFrame
                ' Each hung or slider type follows the same pattern: non-vinyl units get "-", and
                ' vinyl units get a code picked by bIsLatitude1 first and bIsWindquest1 second.
                If bIsDoubleHung Then

                    If Not bIsVinyl1 Then
                        _strStops = strNoFrame
                    Else
                        If bIsLatitude1 Then
                            _strStops = "VDH1"
                        ElseIf bIsWindquest1 Then
                            _strStops = "VQDH1"

                        End If

                    End If
                ElseIf bIsSingleHung Then
                    If Not bIsVinyl1 Then
                        _strStops = strNoFrame
                    Else
                        If bIsLatitude1 Then
                            _strStops = "VSH1"
                        ElseIf bIsWindquest1 Then
                            _strStops = "VQSH1"
                        End If
                    End If
                ElseIf bIsSingleSlider Then
                    If Not bIsVinyl1 Then
                        _strStops = strNoFrame
                    Else
                        If bIsLatitude1 Then
                            _strStops = "VSS1"
                        ElseIf bIsWindquest1 Then
                            _strStops = "VQSS1"
                        End If
                    End If

                ElseIf bIsDoubleSlider Then
                    If Not bIsVinyl1 Then
                        _strStops = strNoFrame
                        ' Appends to the "-" default when a service lookup asks for it. For
                        ' example, a non-vinyl double slider with Hinging "Yes" and
                        ' strSpecialReturnType "Service" returns "-" + "-R" = "--R"; any other
                        ' Hinging answer returns "-".
                        If strHinging = "Yes" And strSpecialReturnType = "Service" Then
                            _strStops = _strStops + "-R"
                        End If
                    Else
                        ' Only bIsLatitude1 has a double slider code; other vinyl double sliders
                        ' keep "-".
                        If bIsLatitude1 Then
                            _strStops = "VSL1"
                        End If


                    End If


                ElseIf bIsTripleSlider Then
                    If Not bIsVinyl1 Then
                        _strStops = strNoFrame
                    Else
                        If bIsLatitude1 Then
                            _strStops = "VTS1"

                        End If

                    End If
                ElseIf bIsPictureSlider Then
                    If Not bIsVinyl1 Then
                        _strStops = strNoFrame
                    Else
                        If bIsLatitude1 Then
                            _strStops = "VPS1"

                        End If

                    End If

                ElseIf bIsCasement And Not bIsSpringScreenKit Then
                    If Not bIsVinyl1 Then

                        ' The Model answer is matched by substring and any Hinging answer other
                        ' than "S" qualifies. The series then picks the code: bIsHeritage gives
                        ' "WCS1", bIsClassic "CCS1", bIsUltra "UCS1". A Classic push-out model has
                        ' no code and keeps "-".
                        If strUnitModel.Contains("Crank Out") And Not strHinging = "S" Then
                            If bIsHeritage Then
                                _strStops = "WCS1"
                            ElseIf bIsClassic Then
                                _strStops = "CCS1"
                            ElseIf bIsUltra Then
                                _strStops = "UCS1"
                            End If
                        ElseIf strUnitModel.Contains("Push Out") And Not strHinging = "S" Then
                            If bIsHeritage Then
                                _strStops = "WCSPO1"
                            ElseIf bIsUltra Then
                                _strStops = "UCSPO1"
                            End If

                        End If
                    Else

                        ' Both vinyl casement families map to the same code "VC1"; Hinging "S"
                        ' leaves the "-" default in place.
                        If bIsLatitude1 And Not strHinging = "S" Then
                            _strStops = "VC1"

                        ElseIf bIsWindquest1 And Not strHinging = "S" Then
                            _strStops = "VC1"
                        End If
                    End If

                ElseIf bIsAwning And Not bIsSpringScreenKit Then
                    If Not bIsVinyl1 Then

                        ' Unlike the casement rule, the non-vinyl awning rule does not look at
                        ' Hinging. For example, a Classic crank-out awning returns "CAW1", while a
                        ' Classic push-out awning keeps "-".
                        If strUnitModel.Contains("Crank Out") Then
                            If bIsClassic Then
                                _strStops = "CAW1"
                            ElseIf bIsHeritage Then
                                _strStops = "WAW1"
                            ElseIf bIsUltra Then
                                _strStops = "UAW1"
                            End If
                        ElseIf strUnitModel.Contains("Push Out") Then
                            If bIsHeritage Then
                                _strStops = "WAWPO1"
                            ElseIf bIsUltra Then
                                _strStops = "UAWPO1"
                            End If
                        End If
                    Else

                        ' Vinyl awnings follow the vinyl casement pattern: both families get "VA1"
                        ' unless Hinging is "S".
                        If bIsLatitude1 And Not strHinging = "S" Then
                            _strStops = "VA1"

                        ElseIf bIsWindquest1 And Not strHinging = "S" Then
                            _strStops = "VA1"
                        End If
                    End If

                ElseIf bIsBasementWindow Then
                    ' Basement units get "VB1" regardless of the vinyl flag or the series.
                    _strStops = "VB1"

                ElseIf bIsSlidingDoor Then

                    If Not bIsVinyl1 Then
                        ' Non-vinyl sliding doors are matched on the Sub Unit Type answer, while
                        ' the "Frame Components" and "Sash Components" branches match the same two
                        ' values against the Model answer. The series picks the prefix and the
                        ' width picks the suffix. For example, a two-wide bIsClassic door gives
                        ' "CGA407-2". Any series that is neither Ultra nor Classic takes the third
                        ' prefix.
                        If strSubUnitType = "Garden-Aire" Or strSubUnitType = "Complementary Forgent - Wood" Then
                            If bIsUltra Then
                                If bIsOneWide1 Then
                                    _strStops = "UGA407-1"
                                ElseIf bIsTwoWide1 Then
                                    _strStops = "UGA407-2"
                                ElseIf bIsThreeWide1 Then
                                    _strStops = "UGA407-3"
                                ElseIf bIsFourWide1 Then
                                    _strStops = "UGA407-4"
                                End If

                            ElseIf bIsClassic Then
                                If bIsOneWide1 Then
                                    _strStops = "CGA407-1"
                                ElseIf bIsTwoWide1 Then
                                    _strStops = "CGA407-2"
                                ElseIf bIsThreeWide1 Then
                                    _strStops = "CGA407-3"
                                ElseIf bIsFourWide1 Then
                                    _strStops = "CGA407-4"
                                End If
                            Else
                                If bIsOneWide1 Then
                                    _strStops = "WGA407-1"
                                ElseIf bIsTwoWide1 Then
                                    _strStops = "WGA407-2"
                                ElseIf bIsThreeWide1 Then
                                    _strStops = "WGA407-3"
                                ElseIf bIsFourWide1 Then
                                    _strStops = "WGA407-4"
                                End If

                            End If
                        Else
                            'NOT Garden-Aire
                        End If
                    Else
                        ' Only three combinations of vinyl family and width have codes. A
                        ' bIsWindquest1 four-wide door, for example, keeps "-" here, and the
                        ' service suffix below is then appended to "-".
                        If bIsLatitude1 And bIsTwoWide1 Then
                            _strStops = "VSP2"
                        ElseIf bIsLatitude1 And bIsFourWide1 Then
                            _strStops = "VSP4"
                        ElseIf bIsWindquest1 And bIsTwoWide1 Then
                            _strStops = "VSQ2"
                        End If

                        ' Service lookups append an operation suffix to whatever code was chosen
                        ' above. The suffix is added even to the "-" default, which gives for
                        ' example "--A".
                        If strSpecialReturnType = "Service" Then
                            If bIsTwoWide1 Then
                                ' Two-wide doors get "-A" when the reversed side agrees with the
                                ' Hinging layout. For example, Latitude two-wide with Reverse
                                ' Operation "Left" and Hinging "AF" returns "VSP2-A", while "Left"
                                ' with "FA" matches neither test and returns "VSP2".
                                If (strReverseOperation = "Left" Or strReverseOperation = "All") And strHinging = "AF" Then
                                    _strStops += "-A"
                                ElseIf (strReverseOperation = "Right" Or strReverseOperation = "All") And strHinging = "FA" Then
                                    _strStops += "-A"
                                End If
                            ElseIf bIsFourWide1 Then
                                ' The three tests run in order. Hinging "FAAFL" with Reverse
                                ' Operation "Left" fails the first test, because that test needs
                                ' "All" or "Left Center", and fails the second on Hinging. It then
                                ' meets the third and returns "VSP4-S". "FAAFR" with "All" returns
                                ' "VSP4-A".
                                If strHinging = "FAAFL" And (strReverseOperation = "All" Or strReverseOperation = "Left Center") Then
                                    _strStops += "-A"
                                ElseIf strHinging = "FAAFR" And (strReverseOperation = "All" Or strReverseOperation = "Right Center") Then
                                    _strStops += "-A"
                                ElseIf strReverseOperation = "Left" Or strReverseOperation = "Right" Then
                                    _strStops += "-S"
                                End If
                            End If
                        End If


                    End If


                ElseIf bIsDoor Then

                    If Not bIsVinyl1 Then
                        _strStops = strNoFrame
                    Else
                        If bIsLatitude1 Then
                            ' Latitude doors choose by width only: two-wide gives "VXD2" and every
                            ' other width gives "VXD1". bIsWindquest1 doors get "VXD1" at any
                            ' width.
                            If Not bIsTwoWide1 Then
                                _strStops = "VXD1"
                            Else
                                _strStops = "VXD2"
                            End If
                        ElseIf bIsWindquest1 Then
                            _strStops = "VXD1"
                        End If
                    End If

                ElseIf bIsFoldingDorWindow Then
                    ' Folding units get a code only when CC_IsUserOnDevServer is true for the
                    ' unit; otherwise the "-" default is returned.
                    If bIsUser Then
                        _strStops = "FD1"

                    End If

                Else

                    _strStops = strNoFrame
                End If

            Case "Exterior Casing/Accessories"
                ' Flags for the whole mull group: each one turns True if any window in oSMG.WIDs
                ' matches and stays True for the rest of the loop.
                Dim bIsSashKit1 As Boolean = False
                Dim bIsClassicSeries1 As Boolean = False
                Dim bIsIntDoor1 As Boolean = False

                Dim bIsScreenKit1 As Boolean = False
                Dim bIsMultislide1 As Boolean = False
                _strStops = ""
                For Each oChild As AWindow In oSMG.WIDs
                    If CSSharedFunctions.CC_IsSashKit(oChild) Then
                        bIsSashKit1 = True
                    End If
                    If oChild.SeriesName = "Classic Series" Then
                        bIsClassicSeries1 = True
                    End If
                    If CSSharedFunctions.CC_IsInteriorDoor(oChild) Then
                        bIsIntDoor1 = True
                    End If
                    If CSSharedFunctions.CC_IsSpringScreenConversionKit(oChild) Then
                        bIsScreenKit1 = True
                    End If

                    If CSSharedFunctions.CC_IsMultiSlide(oChild) Then
                        bIsMultislide1 = True
                    End If
                Next

                ' The result is "All" in this mixed case, and only when no window in the group met
                ' any of the five tests. An empty WIDs collection also gives "All", and a single
                ' matching window gives the empty string.
                If Not bIsSashKit1 And Not bIsClassicSeries1 And Not bIsIntDoor1 And Not bIsScreenKit1 And Not bIsMultislide1 Then

                    _strStops = "All"
                End If

            Case "Interior Casing/Accessories"

                _strStops = ""

                Dim bIsSashKit1 As Boolean = False
                Dim bIsIntDoor1 As Boolean = False
                ' Set when any window in the group passes CC_IsVinyl.
                Dim bIsMTL1 As Boolean = False
                Dim bIsScreenKit1 As Boolean = False
                For Each oChild As AWindow In oSMG.WIDs
                    If CSSharedFunctions.CC_IsSashKit(oChild) Then
                        bIsSashKit1 = True
                    End If
                    If CSSharedFunctions.CC_IsVinyl(oChild) Then
                        bIsMTL1 = True
                    End If
                    If CSSharedFunctions.CC_IsInteriorDoor(oChild) Then
                        bIsIntDoor1 = True
                    End If
                    If CSSharedFunctions.CC_IsSpringScreenConversionKit(oChild) Then
                        bIsScreenKit1 = True
                    End If
                Next
                ' A vinyl window anywhere in the group wins: the result is "ALL" even if sash
                ' kits, interior doors or screen kits are also present. Without one, any of those
                ' three gives the empty string and otherwise the result is "ALL". An empty group
                ' gives "ALL".
                If Not bIsMTL1 Then
                    If bIsSashKit1 Or bIsIntDoor1 Or bIsScreenKit1 Then
                        _strStops = ""
                    Else
                        _strStops = "ALL"

                    End If

                ElseIf bIsMTL1 Then
                    _strStops = "ALL"
                End If

            Case "Extension Jambs"

                ' The vinyl test and the direct-set test below use SourceWindow itself, while the
                ' unit-type flags that follow are gathered from every window in the group.
                Dim bIsUser1 As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
                _strStops = ""
                Dim bIsVinylx As Boolean = False
                If CSSharedFunctions.CC_IsVinyl(SourceWindow) Then
                    bIsVinylx = True
                End If

                Dim bIsCasement1 As Boolean = False
                Dim bIsExtDoor As Boolean = False
                Dim bIsSwingingDoorTrasom As Boolean = False
                Dim bIsCasementBay As Boolean = False
                Dim bIsAwing1 As Boolean = False
                Dim bIsSlidingDoor1 As Boolean = False
                Dim bIsPocketWindow As Boolean = False
                Dim bIsFoldingDoorOrWindow As Boolean = False
                Dim bIsSpringScreenKitJamb As Boolean = False
                Dim bIsVistaLuxe1 As Boolean = False


                For Each oChild As AWindow In oSMG.WIDs
                    If CSSharedFunctions.CC_IsExteriorDoor(oChild) Then
                        bIsExtDoor = True
                    End If
                    If CSSharedFunctions.CC_IsSwingingDoorTransom(oChild) Then
                        bIsSwingingDoorTrasom = True
                    End If

                    ' CC_IsBowBay sets the flag named bIsCasementBay, and the vinyl rule below
                    ' uses that flag to refuse jambs.
                    If CSSharedFunctions.CC_IsBowBay(oChild) Then
                        bIsCasementBay = True
                    End If
                    If CSSharedFunctions.CC_IsSlidingDoor(oChild) Then
                        bIsSlidingDoor1 = True
                    End If
                    If CSSharedFunctions.CC_IsCasement(oChild) Then
                        bIsCasement1 = True
                    End If
                    If CSSharedFunctions.CC_IsCasementProduct(oChild) Then
                        bIsCasement1 = True
                    End If
                    If CSSharedFunctions.CC_IsFoldingDoorOrWindow(oChild) Then
                        bIsFoldingDoorOrWindow = True
                    End If
                    If CSSharedFunctions.CC_IsVistaLuxe(oChild) Then
                        bIsVistaLuxe1 = True
                    End If
                    If CSSharedFunctions.CC_IsSpringScreenConversionKit(oChild) Then
                        bIsSpringScreenKitJamb = True
                    End If

                Next


                ' True only for a source unit in the "VistaLuxe Collection" series that is also an
                ' exterior door or a mitered corner. It matters only to the non-vinyl rule.
                Dim bIsVLDirectSetCasementsOrDoors As Boolean = ((SourceWindow.SeriesName = "VistaLuxe Collection") And _
                                                                 (CSSharedFunctions.CC_IsExteriorDoor(SourceWindow) Or CSSharedFunctions.CC_IsMiteredCorner(SourceWindow)))

                ' Three outcomes. A non-vinyl source whose group has no spring screen kit gets
                ' "ALL" when the group holds any listed type and the source is not a direct-set
                ' unit. A vinyl source gets "ALL" unless the group holds an exterior door,
                ' swinging door transom or bow/bay unit. A non-vinyl source in a group with a kit
                ' matches neither branch and keeps the empty string.
                If Not bIsVinylx And Not bIsSpringScreenKitJamb Then
                    ' The folding door or window type counts only when CC_IsUserOnDevServer is
                    ' true for the source.
                    If (bIsCasement1 Or bIsExtDoor Or bIsCasementBay Or bIsSlidingDoor1 Or bIsVistaLuxe1 Or (bIsFoldingDoorOrWindow And bIsUser1)) And Not bIsVLDirectSetCasementsOrDoors Then
                        _strStops = "ALL"
                    Else
                        _strStops = ""

                    End If
                ElseIf bIsVinylx Then
                    If Not bIsExtDoor And Not bIsSwingingDoorTrasom And Not bIsCasementBay Then
                        _strStops = "ALL"
                    Else
                        _strStops = ""
                    End If
                End If

            Case "Stops"

                ' Mullgroups will not have stops, according to 
                ' developer. If there is no stop profile for a
                ' window then that would mean that there are no
                ' other windows in its mullgroup, otherwise,
                ' it too would have a stop profile.

                _strStops = ""

                Dim bIsClassicSeries1 As Boolean = (SourceWindow.SeriesName = "Classic Series")
                Dim bIsHeritage1 As Boolean = (SourceWindow.SeriesName = "Heritage Series")

                Dim bIsUltra1 As Boolean = (SourceWindow.SeriesName = "Ultra Series")
                Dim bIsVistaLuxe1 As Boolean = (SourceWindow.SeriesName = "VistaLuxe Collection")


                ' Flags and question answers for the source unit only; the stop rules below do not
                ' look at the mull group.
                Dim bIsCSAWVenting As Boolean = CSSharedFunctions.CC_IsAnyCSAWVenting(SourceWindow)
                Dim bIsCasementAwningPicture As Boolean = CSSharedFunctions.CC_IsCasementAwningPicture(SourceWindow)
                Dim bIsCasementAwningTransom As Boolean = CSSharedFunctions.CC_IsCasementAwningTransom(SourceWindow)
                Dim bIsCasementProduct As Boolean = CSSharedFunctions.CC_IsCasementProduct(SourceWindow)
                Dim bIsAwning As Boolean = CSSharedFunctions.CC_IsAwning(SourceWindow)
                Dim bIsVLDirectSet1 As Boolean = CSSharedFunctions.CC_IsVistaLuxeDirectSet(SourceWindow)

                Dim bIsScreenKit1 As Boolean = CSSharedFunctions.CC_IsSpringScreenConversionKit(SourceWindow)
                Dim strModel1 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
                Dim strProfile1 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stop Profile", True)
                Dim strFrameType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Type", True)
                Dim strGlass As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass", True)
                Dim strPerformance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True)
                Dim strWhichPiece As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Which Piece", True)
                Dim strScreen As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True)

                ' A casement/awning transom gets "ALL". The casement rule below excludes transoms,
                ' so for a transom this value stays unless the direct-set check at the end also
                ' applies, and that check gives "ALL" too.
                If bIsCasementAwningTransom Then
                    _strStops = "ALL"
                End If

                ' Any Performance answer containing "Impact" or "Hurricane Zone" skips the
                ' casement rule, leaving "ALL" for transoms and the empty string otherwise, before
                ' the direct-set check.
                If bIsCasementProduct And Not bIsCasementAwningTransom And Not (strPerformance.Contains("Impact") Or strPerformance.Contains("Hurricane Zone")) Then


                    ' Heritage and Classic casement products leave the Select with an empty
                    ' result. Exit Select also skips the direct-set check below, so
                    ' bIsVLDirectSet1 is not consulted for them.
                    If bIsHeritage1 Or bIsClassicSeries1 Then
                        _strStops = "ALL"
                        _strStops = ""
                        Exit Select
                    ElseIf bIsUltra1 Or bIsVistaLuxe1 Then
                        ' The ElseIf is the exact logical complement of this test, so every Ultra
                        ' or VistaLuxe casement product takes one of the two paths: a venting unit
                        ' that is neither picture nor transom exits with an empty result, and
                        ' every other one gets a profile code.
                        If bIsCSAWVenting And Not bIsCasementAwningPicture And Not bIsCasementAwningTransom Then
                            _strStops = "ALL"
                            _strStops = ""
                            Exit Select
                        ElseIf Not bIsCSAWVenting Or bIsCasementAwningPicture Or bIsCasementAwningTransom Then
                            ' The Stop Profile answer picks the code. For example, "Square" gives
                            ' "4083" and "Stepped" gives "4204". Any other non-empty answer gives
                            ' "4060", and an empty answer sets nothing, leaving the empty string.
                            If strProfile1 <> "Square" And strProfile1 <> "" And strProfile1 <> "Stepped" Then
                                _strStops = "4060"
                            ElseIf strProfile1 = "Square" Then
                                _strStops = "4083"
                            ElseIf strProfile1 = "Stepped" Then
                                _strStops = "4204"
                            End If
                            ' A spring screen conversion kit discards the profile code just
                            ' chosen.
                            If bIsScreenKit1 Then
                                _strStops = ""
                            End If
                        End If
                    End If

                    If _strStops <> "" Then
                        _strCompareStop = _strStops
                    Else
                        'leave compareStop at default
                    End If

                End If

                ' A VistaLuxe direct-set unit that reaches this point ends with "ALL", overriding
                ' a profile code or the transom value.
                If bIsVLDirectSet1 Then

                    _strStops = "ALL"

                End If

            Case "Operator Cover"


                _strStops = ""
                Dim strModel1 As String
                Dim strProfile1 As String
                Dim strScreen1 As String
                Dim strPerformance1 As String
                Dim bIsVistaLuxe1 As Boolean

                Dim bIsCSAWVenting As Boolean = CSSharedFunctions.CC_IsAnyCSAWVenting(SourceWindow)
                Dim bIsClassicSeries1 As Boolean = (SourceWindow.SeriesName = "Classic Series")
                Dim bIsHeritage1 As Boolean = (SourceWindow.SeriesName = "Heritage Series")

                Dim bIsUltra1 As Boolean = (SourceWindow.SeriesName = "Ultra Series")
                bIsVistaLuxe1 = (SourceWindow.SeriesName = "VistaLuxe Collection")

                Dim bIsScreenKit1 As Boolean = CSSharedFunctions.CC_IsSpringScreenConversionKit(SourceWindow)
                strModel1 = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
                strProfile1 = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stop Profile", True)
                strScreen1 = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True)
                strPerformance1 = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True)

                ' An Impact or Hurricane Zone Performance answer skips the whole block, so the
                ' empty string set above is returned.
                If Not (strPerformance1.Contains("Impact") Or strPerformance1.Contains("Hurricane Zone")) Then

                    If bIsCSAWVenting Then

                        ' Venting units in any of the four series leave the Select through Exit
                        ' Select with an empty result.
                        If bIsHeritage1 Or bIsClassicSeries1 Then
                            _strStops = "ALL"
                            _strStops = ""
                            Exit Select
                        ElseIf bIsUltra1 Or bIsVistaLuxe1 Then
                            _strStops = "ALL"
                            _strStops = ""
                            Exit Select
                        End If
                    End If
                    'non-csaw vents
                    If _strStops <> "" Then

                        If _strCompareStop <> _strStops And _strCompareStop <> "" Then
                            _strStops = _strStops
                            If _strCompareStop <> "" Then
                                _strStops = _strCompareStop + "/" + _strStops
                            Else
                            End If

                        End If
                    End If

                End If

            Case "Stops/Operator Cover"

                _strStops = ""
                Dim strModel1 As String
                Dim strProfile1 As String
                Dim strScreen1 As String
                Dim _strOptrCoverType As String = ""
                Dim _strCasementStopType As String = ""

                Dim bIsCasement As Boolean = CSSharedFunctions.CC_IsCasement(SourceWindow)
                Dim bIsClassicSeries1 As Boolean = (SourceWindow.SeriesName = "Classic Series")
                Dim bIsHeritage1 As Boolean = (SourceWindow.SeriesName = "Heritage Series")

                Dim bIsUltra1 As Boolean = (SourceWindow.SeriesName = "Ultra Series")
                Dim bIsVistaLuxe1 As Boolean = (SourceWindow.SeriesName = "VistaLuxe Collection")
                Dim bIsCSAWVenting As Boolean = CSSharedFunctions.CC_IsAnyCSAWVenting(SourceWindow)
                Dim bIsCasementAwningPicture As Boolean = CSSharedFunctions.CC_IsCasementAwningPicture(SourceWindow)
                Dim bIsCasementAwningTransom As Boolean = CSSharedFunctions.CC_IsCasementAwningTransom(SourceWindow)
                Dim bIsAwning As Boolean = CSSharedFunctions.CC_IsAwning(SourceWindow)
                Dim bIsLinealBulkParts As Boolean = CSSharedFunctions.CC_IsLinealBulkParts(SourceWindow)
                Dim bIsFrenchCasement As Boolean = CSSharedFunctions.CC_IsFrenchCasement(SourceWindow)
                Dim bIsScreenKit1 As Boolean = CSSharedFunctions.CC_IsSpringScreenConversionKit(SourceWindow)
                strModel1 = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
                strProfile1 = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Stop Profile", True)
                strScreen1 = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Type", True)
                Dim strGlass As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass", True)
                Dim strPerformance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True)
                Dim strWhichPiece As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Which Piece", True)
                Dim strScreen As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True)

                ' Lineal bulk parts are decided by series alone: Heritage or Classic gives
                ' "StopOperHeritage1" and Ultra gives "StopOperUltra1". Any other series keeps the
                ' empty string, and the non-lineal rules below are then skipped.
                If bIsLinealBulkParts Then
                    If bIsHeritage1 Or bIsClassicSeries1 Then
                        _strStops = "StopOperHeritage1"
                    ElseIf bIsUltra1 Then
                        _strStops = "StopOperUltra1"
                    End If

                End If

                If Not bIsLinealBulkParts Then

                    ' This test comes before the venting test, so a non-impact casement, awning or
                    ' casement/awning picture in one of the four series exits with "ALL", provided
                    ' its Stop Profile answer does not contain "Direct Set". This holds even when
                    ' the unit is also venting.
                    If bIsCasement Or bIsAwning Or bIsCasementAwningPicture Then
                        If Not (strPerformance.Contains("Impact") Or strPerformance.Contains("Hurricane Zone")) And strProfile1.Contains("Direct Set") = False Then

                            If bIsClassicSeries1 Or bIsHeritage1 Then
                                _strStops = "ALL"
                                Exit Select
                            ElseIf bIsUltra1 Or bIsVistaLuxe1 Then
                                _strStops = "ALL"
                                Exit Select
                            End If
                        End If
                    End If

                    If Not (strPerformance.Contains("Impact") Or strPerformance.Contains("Hurricane Zone")) Then
                        ' Only units that passed the casement rule above without exiting reach
                        ' this test, and venting units in the four series then exit with an empty
                        ' result.
                        If bIsCSAWVenting Then
                            If bIsClassicSeries1 Or bIsHeritage1 Then
                                _strStops = "ALL"
                                _strStops = ""
                                Exit Select
                            ElseIf bIsUltra1 Or bIsVistaLuxe1 Then
                                _strStops = "ALL"
                                _strStops = ""
                                Exit Select
                            End If

                        End If
                        If _strCasementStopType <> "" Then

                            If _strOptrCoverType <> _strCasementStopType And _strOptrCoverType <> "" Then
                                If _strOptrCoverType <> "" Then
                                    _strStops = _strOptrCoverType + "/" + _strCasementStopType
                                End If
                            ElseIf _strOptrCoverType = _strCasementStopType Then
                                _strStops = _strOptrCoverType
                            End If
                        ElseIf _strOptrCoverType <> "" And _strCasementStopType = "" Then
                            _strStops = _strOptrCoverType

                        End If
                    End If
                    ' Reached only when no earlier Exit Select fired. A spring screen conversion
                    ' kit that is also a French casement then gets "ALL".
                    If bIsScreenKit1 Then
                        If bIsFrenchCasement Then
                            _strStops = "ALL"

                        End If
                    End If


                End If


            Case "Weatherstrip"
                Dim bIsVinylm As Boolean = CSSharedFunctions.CC_IsVinyl(SourceWindow)
                Dim bIsCasementTransomPicture As Boolean = CSSharedFunctions.CC_IsCasementTransomPicture(SourceWindow)
                Dim bIsCasement As Boolean = CSSharedFunctions.CC_IsCasement(SourceWindow)
                Dim bIsAwning As Boolean = CSSharedFunctions.CC_IsAwning(SourceWindow)
                Dim bIsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
                Dim bIsFoldingDoorOrWindow As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
                Dim bIsOneWide As Boolean = CSSharedFunctions.CC_IsOneWide(SourceWindow)
                Dim bisSpringScreenKit As Boolean = CSSharedFunctions.CC_IsSpringScreenConversionKit(SourceWindow)

                Dim strModel As String
                Dim bIsUserOnDevServer As Boolean


                _strStops = ""
                strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
                bIsUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)

                ' Vinyl units and spring screen kits get no weatherstrip group. Among the rest,
                ' casements, awnings and casement transom pictures get "WSTP1". A sliding door
                ' also gets it when its Model is one of the two listed values and it is not
                ' one-wide. For example, a two-wide door of that model gets "WSTP1", while a
                ' one-wide door gets the empty string.
                If Not bIsVinylm And Not bisSpringScreenKit Then
                    If bIsCasement Or bIsAwning Or bIsCasementTransomPicture Then
                        _strStops = "WSTP1"
                    ElseIf bIsSlidingDoor And (strModel = "Garden-Aire" Or strModel = "Complementary Forgent - Wood") And Not bIsOneWide Then
                        _strStops = "WSTP1"
                    ElseIf bIsFoldingDoorOrWindow Then
                        ' Folding units get "WSTP1" only when CC_IsUserOnDevServer is true for the
                        ' unit.
                        If bIsUserOnDevServer Then
                            _strStops = "WSTP1"
                        Else
                            'not accessing for fold down as this function only needs to run for the ss app
                            'and fd will always be made with the wood weatherstrip
                        End If
                    Else
                        'don't access for fixed, and other unit types at present
                        _strStops = ""
                    End If
                Else
                    _strStops = ""
                End If
            Case "Glazing Bead"
                Dim bIsVinyl3 As Boolean = CSSharedFunctions.CC_IsVinyl(SourceWindow)
                Dim bIsCasement3 As Boolean = CSSharedFunctions.CC_IsCasement(SourceWindow)
                Dim bIsAwning3 As Boolean = CSSharedFunctions.CC_IsAwning(SourceWindow)
                Dim bIsDoubleHung3 As Boolean = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
                Dim bIsSingleHung3 As Boolean = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
                Dim bIsDoubleHungStudio As Boolean = CSSharedFunctions.CC_IsDoubleHungStudio(SourceWindow)
                Dim bIsSingleHungStudio As Boolean = CSSharedFunctions.CC_IsSingleHungStudio(SourceWindow)

                Dim bIsDoubleHungTransom As Boolean = CSSharedFunctions.CC_IsDoubleHungTransom(SourceWindow)
                Dim bIsSingleHungTransom As Boolean = CSSharedFunctions.CC_IsSingleHungTransom(SourceWindow)
                Dim bIsDoubleSlider As Boolean = CSSharedFunctions.CC_IsDoubleSlider(SourceWindow)
                Dim bIsSingleSlider As Boolean = CSSharedFunctions.CC_IsSingleSlider(SourceWindow)
                Dim bIsTripleSlider As Boolean = CSSharedFunctions.CC_IsTripleSlider(SourceWindow)
                Dim bIsPictureSlider As Boolean = CSSharedFunctions.CC_IsPictureSlider(SourceWindow)
                Dim bIsSlidingDoor3 As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
                Dim bIsSlidingDoorTransom As Boolean = CSSharedFunctions.CC_IsSlidingDoorTransom(SourceWindow)
                Dim bIsBasementWindow As Boolean = CSSharedFunctions.CC_IsBasement(SourceWindow)
                Dim bIsSpringScreenKit As Boolean = CSSharedFunctions.CC_IsSpringScreenConversionKit(SourceWindow)
                Dim bIsOneWide5 As Boolean = CSSharedFunctions.CC_IsOneWide(SourceWindow)
                Dim bIsTwoWide5 As Boolean = CSSharedFunctions.CC_IsTwoWide(SourceWindow)
                Dim bIsThreeWide5 As Boolean = CSSharedFunctions.CC_IsThreeWide(SourceWindow)
                Dim bIsFourWide5 As Boolean = CSSharedFunctions.CC_IsFourWide(SourceWindow)

                Dim bIsCasementTransomPicture3 As Boolean = CSSharedFunctions.CC_IsCasementTransomPicture(SourceWindow)
                Dim bIsVLDirectSet5 As Boolean = CSSharedFunctions.CC_IsVistaLuxeDirectSet(SourceWindow)

                Dim bIsForgent As Boolean = CSSharedFunctions.CC_IsForgent(SourceWindow)

                _strStops = ""
                ' A unit with bIsForgent takes this first branch even when it is vinyl, so it
                ' never receives one of the vinyl glazing codes below. In this branch the result
                ' is "ALL" unless the series is "Advantage Series", the unit is a VistaLuxe direct
                ' set, or it is a spring screen kit.
                If Not bIsVinyl3 Or bIsForgent Then
                    If SourceWindow.SeriesName <> "Advantage Series" And Not bIsVLDirectSet5 And Not bIsSpringScreenKit Then
                        _strStops = "ALL"
                    End If

                ElseIf bIsCasement3 Or bIsAwning3 Or bIsCasementTransomPicture3 Then
                    _strStops = "VC1"
                ElseIf bIsDoubleHung3 Then
                    _strStops = "VDH1"
                ElseIf bIsSingleHung3 Then
                    _strStops = "VSH1"

                ElseIf bIsDoubleHungStudio Or bIsSingleHungStudio Or bIsDoubleHungTransom Or bIsSingleHungTransom Then
                    _strStops = "VDHS1"
                ElseIf bIsDoubleSlider Then
                    _strStops = "VDS1"
                ElseIf bIsSingleSlider Then
                    _strStops = "VSS1"
                ElseIf bIsTripleSlider Then
                    _strStops = "VTS1"
                ElseIf bIsPictureSlider Then
                    _strStops = "VPS1"
                ElseIf bIsSlidingDoor3 Then

                    ' Vinyl sliding doors take the width as the code's digit. For example,
                    ' three-wide gives "VSD3", and a door for which no width predicate is true
                    ' keeps the empty string.
                    If bIsOneWide5 Then
                        _strStops = "VSD1"
                    ElseIf bIsTwoWide5 Then
                        _strStops = "VSD2"
                    ElseIf bIsThreeWide5 Then
                        _strStops = "VSD3"
                    ElseIf bIsFourWide5 Then
                        _strStops = "VSD4"
                    End If

                ElseIf bIsSlidingDoorTransom Then
                    _strStops = "VSDT1"
                ElseIf bIsBasementWindow Then
                    _strStops = "VBS1"

                End If
            Case "Saddle Only"
                Dim bIsExtDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
                Dim bIsCommercial As Boolean = CSSharedFunctions.CC_IsCommercialDoor(SourceWindow)
                Dim bIsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(SourceWindow)

                _strStops = ""

                ' Only non-vinyl exterior doors qualify. For example, a non-commercial exterior
                ' door in "Heritage Series" or "Ultra Series" returns "SADDLE", and the same door
                ' in any other series, or a commercial one, returns the empty string.
                If Not bIsVinyl Then


                    If bIsExtDoor And (SourceWindow.SeriesName = "Heritage Series" Or SourceWindow.SeriesName = "Ultra Series") And Not bIsCommercial Then
                        _strStops = "SADDLE"
                    End If
                End If

            Case "PDL Kit"
                Dim bIsVinylm As Boolean = CSSharedFunctions.CC_IsVinyl(SourceWindow)
                Dim bIsCasementTransomPicture As Boolean = CSSharedFunctions.CC_IsCasementTransomPicture(SourceWindow)
                Dim bIsCasement As Boolean = CSSharedFunctions.CC_IsCasement(SourceWindow)
                Dim bIsCasementBay As Boolean = CSSharedFunctions.CC_IsCasementBay(SourceWindow)
                Dim bIsCasementBow As Boolean = CSSharedFunctions.CC_IsCasementBow(SourceWindow)
                Dim bIsInswingCasement As Boolean = CSSharedFunctions.CC_IsInswingCasement(SourceWindow)
                Dim bIsInswingFrenchCasement As Boolean = CSSharedFunctions.CC_IsInswingFrenchCasement(SourceWindow)
                Dim bIsFrenchCasement As Boolean = CSSharedFunctions.CC_IsFrenchCasement(SourceWindow)

                Dim bIsAwning As Boolean = CSSharedFunctions.CC_IsAwning(SourceWindow)
                Dim bIsSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
                Dim bIsSingleHungBay As Boolean = CSSharedFunctions.CC_IsSingleHungBay(SourceWindow)
                Dim bIsDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
                Dim bIsDoubleSingleHungStudio As Boolean = CSSharedFunctions.CC_IsDoubleSingleHungStudio(SourceWindow)
                Dim bIsDoubleSingleHungTransom As Boolean = CSSharedFunctions.CC_IsDoubleSingleHungTransom(SourceWindow)
                Dim bIsDoubleHungBay As Boolean = CSSharedFunctions.CC_IsDoubleHungBay(SourceWindow)
                Dim bIsSashKit As Boolean = CSSharedFunctions.CC_IsSashKit(SourceWindow)
                Dim bIsDoubleSlider As Boolean = CSSharedFunctions.CC_IsDoubleSlider(SourceWindow)
                Dim bIsTripleSlider As Boolean = CSSharedFunctions.CC_IsTripleSlider(SourceWindow)
                Dim bIsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(SourceWindow)
                Dim bIsSwingingDoorTransom As Boolean = CSSharedFunctions.CC_IsSwingingDoorTransom(SourceWindow)
                Dim bIsSlidingDoorTransom As Boolean = CSSharedFunctions.CC_IsSlidingDoorTransom(SourceWindow)
                Dim bIsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)

                Dim bIsFoldingDorWindow As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(SourceWindow)
                Dim bIsLiftandSlide As Boolean = CSSharedFunctions.CC_IsLiftandSlide(SourceWindow)
                Dim bIsTiltTurn As Boolean = CSSharedFunctions.CC_IsTiltTurn(SourceWindow)
                Dim bIsMultislide As Boolean = CSSharedFunctions.CC_IsMultiSlide(SourceWindow)
                Dim bIsPocketWindow As Boolean = CSSharedFunctions.CC_IsPocketWindow(SourceWindow)
                Dim bIsScreenConversionKit As Boolean = CSSharedFunctions.CC_IsSpringScreenConversionKit(SourceWindow)
                Dim bIsForgent As Boolean = CSSharedFunctions.CC_IsForgent(SourceWindow)
                Dim bIs4500 = CSSharedFunctions.CC_Is4500(SourceWindow)

                Dim bIsVistaLuxe As Boolean = CSSharedFunctions.CC_IsVistaLuxe(SourceWindow)
                Dim bIsHeritage As Boolean = CSSharedFunctions.CC_IsHeritage(SourceWindow)

                Dim bIsUserOnDevServer As Boolean
                bIsUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)

                _strStops = ""
                ' A non-vinyl unit gets "PDL1" when any one of the listed type predicates is true;
                ' a vinyl unit gets nothing from this test.
                If Not bIsVinylm And (bIsCasement Or bIsCasementTransomPicture Or bIsAwning Or bIsSlidingDoor Or bIsVistaLuxe _
                  Or (bIsFoldingDorWindow Or bIsFrenchCasement Or bIsCasementBay Or bIsCasementBow Or bIsDoubleHung Or bIsDoubleSingleHungStudio Or bIsDoubleSingleHungTransom Or bIsDoubleHungBay Or bIsSashKit Or bIsDoubleSlider Or bIsTripleSlider Or bIsExteriorDoor Or bIsSwingingDoorTransom Or bIsSlidingDoorTransom Or bIsInswingCasement Or bIsInswingFrenchCasement Or bIsSingleHung Or bIsSingleHungBay Or bIsTiltTurn Or bIsMultislide Or bIsPocketWindow Or bIsLiftandSlide)) Then

                    _strStops = "PDL1"
                End If
                ' Applied after the vinyl test, so bIsForgent or bIs4500 gives "PDL1" even for a
                ' vinyl unit.
                If bIsForgent Or bIs4500 Then
                    _strStops = "PDL1"
                End If
                ' Runs last, so a spring screen conversion kit returns the empty string whatever
                ' the two tests above chose.
                If bIsScreenConversionKit Then
                    _strStops = ""
                End If
            Case "Other Component"
                Dim bIsSpringScreenKit As Boolean = CSSharedFunctions.CC_IsSpringScreenConversionKit(SourceWindow)
                Dim bIsForgent As Boolean = CSSharedFunctions.CC_IsForgent(SourceWindow)
                Dim bIs4500 = CSSharedFunctions.CC_Is4500(SourceWindow)

                _strStops = ""   'will not allow a user select and will be reserved for special cases to be allowed a select by the ss app
                ' The two tests run in this order, so bIsForgent or bIs4500 clears the "ALL" given
                ' to non-kit units. The result is "ALL" only when none of the three flags is set.
                If Not bIsSpringScreenKit Then
                    _strStops = "ALL"
                End If
                If bIsForgent Or bIs4500 Then
                    _strStops = ""
                End If
            Case "Frame Components", "ADA Ramp Kit"
                Dim bIsVinyl5 As Boolean = CSSharedFunctions.CC_IsVinyl(SourceWindow)
                Dim bIsDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
                Dim bIsSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
                Dim bIsTripleSlider As Boolean = CSSharedFunctions.CC_IsTripleSlider(SourceWindow)
                Dim bIsPictureSlider As Boolean = CSSharedFunctions.CC_IsPictureSlider(SourceWindow)
                Dim bIsDoubleSlider As Boolean = CSSharedFunctions.CC_IsDoubleSlider(SourceWindow)
                Dim bIsSingleSlider As Boolean = CSSharedFunctions.CC_IsSingleSlider(SourceWindow)
                Dim bIsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
                Dim bIsTwoWide As Boolean = CSSharedFunctions.CC_IsTwoWide(SourceWindow)
                Dim bIsFourWide As Boolean = CSSharedFunctions.CC_IsFourWide(SourceWindow)
                Dim bIsLatitude As Boolean = CSSharedFunctions.CC_IsLatitude(SourceWindow)
                Dim bIsWindquest As Boolean = CSSharedFunctions.CC_IsWindquest(SourceWindow)
                Dim bIsOneWide As Boolean = CSSharedFunctions.CC_IsOneWide(SourceWindow)
                Dim bIsThreeWide As Boolean = CSSharedFunctions.CC_IsThreeWide(SourceWindow)
                Dim bIsUltra1 As Boolean = CSSharedFunctions.CC_IsUltra(SourceWindow)
                Dim bIsClassic1 As Boolean = CSSharedFunctions.CC_IsClassic(SourceWindow)
                Dim bIsScreenConversionKit As Boolean = CSSharedFunctions.CC_IsSpringScreenConversionKit(SourceWindow)

                Dim strModel As String
                strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
                _strStops = ""

                ' Vinyl units are coded by family first and then by type. For example, a
                ' bIsLatitude four-wide sliding door gives "VSD4", and a bIsWindquest sliding door
                ' gives "VSQ2" at any width. A vinyl unit that is in neither family keeps the
                ' empty string.
                If bIsVinyl5 Then
                    If bIsLatitude Then
                        If bIsDoubleHung Then
                            _strStops = "VDH1"
                        ElseIf bIsSingleHung Then
                            _strStops = "VSH1"
                        ElseIf bIsDoubleSlider Then
                            _strStops = "VDS1"
                        ElseIf bIsSingleSlider Then
                            _strStops = "VSS1"
                        ElseIf bIsTripleSlider Then
                            _strStops = "VTS1"
                        ElseIf bIsPictureSlider Then
                            _strStops = "VPS1"
                        ElseIf bIsSlidingDoor And bIsTwoWide Then
                            _strStops = "VSD2"
                        ElseIf bIsSlidingDoor And bIsFourWide Then
                            _strStops = "VSD4"
                        End If
                    ElseIf bIsWindquest Then
                        If bIsDoubleHung Then
                            _strStops = "VQDH1"
                        ElseIf bIsSingleHung Then
                            _strStops = "VQSH1"
                        ElseIf bIsSingleSlider Then
                            _strStops = "VQSS1"
                        ElseIf bIsTripleSlider Then
                            _strStops = "VQTS1"
                        ElseIf bIsSlidingDoor Then
                            _strStops = "VSQ2"
                        End If
                    End If
                ElseIf Not bIsVinyl5 And Not bIsScreenConversionKit Then
                    ' Non-vinyl, non-kit sliding doors are matched on the Model answer. Ultra is
                    ' tested first, then Classic, and every other series takes the third prefix.
                    ' For example, an Ultra one-wide door gives "UGA407-1". Other non-vinyl units
                    ' keep the empty string.
                    If bIsSlidingDoor And (strModel = "Garden-Aire" Or strModel = "Complementary Forgent - Wood") Then
                        If bIsUltra1 Then
                            If bIsOneWide Then
                                _strStops = "UGA407-1"
                            ElseIf bIsTwoWide Then
                                _strStops = "UGA407-2"
                            ElseIf bIsThreeWide Then
                                _strStops = "UGA407-3"
                            ElseIf bIsFourWide Then
                                _strStops = "UGA407-4"
                            End If

                        ElseIf bIsClassic1 Then
                            If bIsOneWide Then
                                _strStops = "CGA407-1"
                            ElseIf bIsTwoWide Then
                                _strStops = "CGA407-2"
                            ElseIf bIsThreeWide Then
                                _strStops = "CGA407-3"
                            ElseIf bIsFourWide Then
                                _strStops = "CGA407-4"
                            End If
                        Else
                            If bIsOneWide Then
                                _strStops = "WGA407-1"
                            ElseIf bIsTwoWide Then
                                _strStops = "WGA407-2"
                            ElseIf bIsThreeWide Then
                                _strStops = "WGA407-3"
                            ElseIf bIsFourWide Then
                                _strStops = "WGA407-4"
                            End If

                        End If
                    Else
                        'NOT Garden-Aire
                    End If
                Else

                End If
            Case "Sash Components"
                Dim bIsVinyl6 As Boolean = CSSharedFunctions.CC_IsVinyl(SourceWindow)
                Dim bIsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
                Dim bIsTwoWide2 As Boolean = CSSharedFunctions.CC_IsTwoWide(SourceWindow)
                Dim bIsFourWide2 As Boolean = CSSharedFunctions.CC_IsFourWide(SourceWindow)
                Dim bIsSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
                Dim bIsSingleSlider As Boolean = CSSharedFunctions.CC_IsSingleSlider(SourceWindow)
                Dim bIsLatitude As Boolean = CSSharedFunctions.CC_IsLatitude(SourceWindow)
                Dim bIsWindquest As Boolean = CSSharedFunctions.CC_IsWindquest(SourceWindow)
                Dim bIsOneWide2 As Boolean = CSSharedFunctions.CC_IsOneWide(SourceWindow)
                Dim bIsThreeWide As Boolean = CSSharedFunctions.CC_IsThreeWide(SourceWindow)

                Dim bIsUltra1 As Boolean = CSSharedFunctions.CC_IsUltra(SourceWindow)
                Dim bIsClassic1 As Boolean = CSSharedFunctions.CC_IsClassic(SourceWindow)
                Dim bIsScreenConversionKit As Boolean = CSSharedFunctions.CC_IsSpringScreenConversionKit(SourceWindow)

                Dim strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)

                _strStops = ""

                ' Same structure as "Frame Components" with fewer vinyl codes. bIsLatitude covers
                ' only two-wide and four-wide sliding doors, and bIsWindquest covers single hung,
                ' single slider and sliding doors, so a Latitude double hung, for example, returns
                ' the empty string.
                If bIsVinyl6 Then
                    If bIsLatitude Then
                        If bIsSlidingDoor And bIsTwoWide2 Then
                            _strStops = "VSD2"
                        ElseIf bIsSlidingDoor And bIsFourWide2 Then
                            _strStops = "VSD4"
                        End If
                    ElseIf bIsWindquest Then
                        If bIsSingleHung Then
                            _strStops = "VQSH1"
                        ElseIf bIsSingleSlider Then
                            _strStops = "VQSS1"
                        ElseIf bIsSlidingDoor Then
                            _strStops = "VSQ2"
                        End If
                    End If
                ElseIf Not bIsVinyl6 And Not bIsScreenConversionKit Then

                    ' The non-vinyl sliding door codes match the "Frame Components" branch
                    ' exactly, built from the same series prefix and width suffix.
                    If bIsSlidingDoor And (strModel = "Garden-Aire" Or strModel = "Complementary Forgent - Wood") Then
                        If bIsUltra1 Then
                            If bIsOneWide2 Then
                                _strStops = "UGA407-1"
                            ElseIf bIsTwoWide2 Then
                                _strStops = "UGA407-2"
                            ElseIf bIsThreeWide Then
                                _strStops = "UGA407-3"
                            ElseIf bIsFourWide2 Then
                                _strStops = "UGA407-4"
                            End If

                        ElseIf bIsClassic1 Then
                            If bIsOneWide2 Then
                                _strStops = "CGA407-1"
                            ElseIf bIsTwoWide2 Then
                                _strStops = "CGA407-2"
                            ElseIf bIsThreeWide Then
                                _strStops = "CGA407-3"
                            ElseIf bIsFourWide2 Then
                                _strStops = "CGA407-4"
                            End If
                        Else
                            If bIsOneWide2 Then
                                _strStops = "WGA407-1"
                            ElseIf bIsTwoWide2 Then
                                _strStops = "WGA407-2"
                            ElseIf bIsThreeWide Then
                                _strStops = "WGA407-3"
                            ElseIf bIsFourWide2 Then
                                _strStops = "WGA407-4"
                            End If

                        End If
                    Else
                        'NOT Garden-Aire
                    End If
                Else

                End If
            Case "Parts"

                ' Windows get the window configuration path and every other unit gets the door
                ' path, so this branch never returns the empty string.
                If CSSharedFunctions.CC_IsWindow(SourceWindow) Then
                    _strStops = "CONFIG/COMPONENTS/WINDOW"
                Else
                    _strStops = "CONFIG/COMPONENTS/DOOR"
                End If

            Case "Window Operating Hardware", "Window Weatherstrip", "Other Part"

                ' Non-window units leave this branch with the empty string from the start of the
                ' function.
                If CSSharedFunctions.CC_IsWindow(SourceWindow) Then
                    _strStops = "CONFIG/COMPONENTS/WINDOW"
                End If
            Case "Door Handle Sets", "Door Hinges", "Door Hardware", "Door Locking Hardware", "Door Weatherstrip", "Door Strikes"

                ' Gated by CC_IsDoor, so a unit that fails it returns the empty string rather than
                ' the window path.
                If CSSharedFunctions.CC_IsDoor(SourceWindow) Then
                    _strStops = "CONFIG/COMPONENTS/DOOR"
                End If
            Case "Wood Part", "Aluminum Extrusions", "Vinyl Extrusions", "Other Part"

                ' Like "Parts", this branch gives every unit one of the two configuration paths.
                If CSSharedFunctions.CC_IsWindow(SourceWindow) Then
                    _strStops = "CONFIG/COMPONENTS/WINDOW"
                Else
                    _strStops = "CONFIG/COMPONENTS/DOOR"
                End If
        End Select

        ' Returns whatever the chosen branch left in _strStops; callers must handle "-", "All" and
        ' "ALL" as distinct strings alongside the empty string and the codes.
        Return _strStops

    End Function

End Class
