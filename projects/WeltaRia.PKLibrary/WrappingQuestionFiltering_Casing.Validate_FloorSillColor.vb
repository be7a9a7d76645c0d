' Filters the door sill and floor sill colour questions for a sub-mull group by scanning every
' unit in oSMG.WIDs and then showing, hiding and annotating answers. Both methods read current
' backend answers from the wrapping's "Casing-Jambs-Trim" section and from each unit's "Unit" and
' "Performance" sections, and fold them into flags. Validate_DoorSill builds a lead-frame key and
' asks PK_LookupAttribute about each answer, using table "101" for the plate path and "119" for
' the combination path; later checks then override that result. Validate_FloorSillColor bases its
' outcome on whichever door sill and door sill colour answers are currently set. Each method ends
' by calling ValidateCurrentQuestion on the question it changed.
Imports ZALDETIA.DataLayer

Partial Public Class WrappingQuestionFiltering_Casing
    Inherits VSAPKLibrary

#Region "Public/Global functions"
    ''' <summary>
    ''' Shows the floor sill colour question only for a sill that matches aluminum, and narrows its
    ''' colours to the chosen door sill colour. A unit that passes CC_IsComponentPartsOtherComponent
    ''' hides the question, whatever the other checks found.
    ''' </summary>
    Private Sub Validate_FloorSillColor(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByRef FloorSillColor As WeltaRia.Question)
        ' A missing question is skipped, so nothing below, including the final validation, runs
        ' for it.
        If FloorSillColor Is Nothing Then
            Exit Sub
        End If

        Dim currentColorValue As String
        Dim currentColorChoice As Answer
        Dim currentFloorSillValue As String
        Dim currentDoorSillValue As String
        Dim currentUnitTypeBackend As String = ""
        Dim aluminumFloorSill As Boolean = False
        Dim otherComponent As Boolean = False

        ' By the questions they read, currentFloorSillValue holds the "Door Sill" answer and
        ' currentDoorSillValue holds the "Floor Sill on Bottommost Window(s)" answer. The tests
        ' below use them in that sense.
        currentFloorSillValue = GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Door Sill", True)
        currentColorValue = GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Door Sill Color", True)
        currentDoorSillValue = GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Floor Sill on Bottommost Window(s)", True)
        currentUnitTypeBackend = ""

        ' The flags are OR-ed across units, so a single unit passing CC_IsVinyl or
        ' CC_IsComponentPartsOtherComponent is enough to set them.
        For tmpIndex = 0 To oSMG.WIDs.Count - 1
            If CC_IsVinyl(oSMG.WIDs(tmpIndex)) Then
                aluminumFloorSill = True
            End If
            If CC_IsComponentPartsOtherComponent(oSMG.WIDs(tmpIndex)) Then
                otherComponent = True
            End If
            currentUnitTypeBackend = GetQuestionCurrentBackEndValue(oSMG.WIDs(tmpIndex), "Unit", "Unit Type", True)
        Next

        ' The floor sill answer must literally begin with "Match Aluminum,". When this test fails,
        ' Visible is left as it was rather than forced to False.
        If Not aluminumFloorSill AndAlso currentDoorSillValue.StartsWith("Match Aluminum,") Then
            FloorSillColor.Visible = True

            ' Once a door sill and its colour are chosen, every colour except that one is
            ' hidden, so the floor sill matches the door sill.
            If currentFloorSillValue <> "" AndAlso currentColorValue <> "" Then
                ' Colours are only hidden and never re-shown here. With a door sill colour of
                ' "White", for example, every other colour answer ends up hidden.
                For Each currentColorChoice In FloorSillColor.Answers
                    If currentColorChoice.BackendName <> currentColorValue Then
                        currentColorChoice.Visible = False
                    End If
                Next
            End If
        End If

        If otherComponent Then
            FloorSillColor.Visible = False
        End If

        ' Unlike the door sill method, this call passes no wrapping or group.
        ValidateCurrentQuestion(FloorSillColor, Nothing, Nothing)

    End Sub
    ''' <summary>
    ''' Decides which door sill answers are offered. Unit flags lead to one of two lookup paths,
    ''' plate ("101") or combination ("119"), and then several unit-type overrides run in a fixed
    ''' order. Commercial and pivot checks come last, so they replace the lookup result. Pivot runs
    ''' after commercial, so a group with both ends with the pivot set of answers.
    ''' </summary>
    Private Sub Validate_DoorSill(ByVal SourceWrap As AVSAWrapping, ByVal oSMG As MullHelpers.SubMullGroup, ByVal strSeries As String, ByRef DoorSill As WeltaRia.Question)
        ' A missing question exits at once, so the later DoorSill checks may assume it exists.
        If DoorSill Is Nothing Then
            Exit Sub
        End If

        Dim otherComponent As Boolean
        Dim standAloneComponentPartsSill As Boolean
        Dim stdAloneComponentPartsCornerSection As Boolean
        Dim exteriorDoor As Boolean
        Dim exteriorFoldingDoor As Boolean
        Dim fiberglassPanel As Boolean
        Dim steelPanel As Boolean
        Dim stile2Point25 As Boolean
        Dim kPanel As Boolean
        Dim ctruline As Boolean
        Dim newKPanel As Boolean
        Dim ultra As Boolean
        Dim hurricaneImpact As Boolean
        Dim hinge2 As Boolean
        Dim saddleType As Boolean
        Dim commercialDoor As Boolean
        Dim teutonicEntranceDoor As Boolean
        Dim four500 As Boolean
        Dim sliderStat As Boolean
        Dim sliderMix As Boolean
        Dim vi As Boolean
        Dim StandAloneComponentPartsScreen As Boolean
        Dim vlAL As Boolean
        Dim IsUserOnDevServer As Boolean
        Dim ExtFoldingDoor As Boolean
        Dim pivot As Boolean

        Dim UnitFireLabel3 As String
        Dim UnitSashMatl3 As String
        Dim UnitOP3 As String
        Dim hinge3 As String
        Dim WinOP3 As String
        Dim PerfVal As String
        Dim stile3 As String
        Dim SidelitePO3 As String

        Dim DoorSillBumperSort As Answer, DoorSillBumperSort2 As Answer
        Dim Ret2 As String

        Dim Ret As String
        Dim SashMatl As String = ""
        Dim AFrac3 As String
        Dim SubCat As String = ""
        Dim AInch3 As Double
        Dim SeriesLookup As String
        Dim DSComboLeadFrame As String
        Dim SillLookupVal As String
        Dim DSPlateLeadFrame As String
        Dim dsList As New List(Of String)
        Dim Width48Over As Boolean

        ' Every flag and text value starts empty or False. The loop below only ever sets flags to
        ' True, so a flag means at least one unit matched.
        UnitFireLabel3 = ""
        UnitSashMatl3 = ""
        UnitOP3 = ""
        hinge3 = ""
        WinOP3 = ""
        PerfVal = ""
        SidelitePO3 = ""
        stile3 = ""
        exteriorDoor = False
        hinge2 = False
        vlAL = False
        exteriorFoldingDoor = False
        ultra = False
        hurricaneImpact = False
        vi = False
        teutonicEntranceDoor = False
        commercialDoor = False
        SillLookupVal = ""
        ExtFoldingDoor = False
        four500 = False
        sliderStat = False
        sliderMix = False
        IsUserOnDevServer = False
        stile2Point25 = False
        kPanel = False
        ctruline = False
        newKPanel = False
        standAloneComponentPartsSill = False
        stdAloneComponentPartsCornerSection = False
        StandAloneComponentPartsScreen = False
        pivot = False
        Width48Over = False
        saddleType = False
        otherComponent = False


        AFrac3 = GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Jamb Depth", True)
        SubCat = GetQuestionCurrentBackEndValue(CType(SourceWrap, VSAWrapping), "Casing-Jambs-Trim", "Sub Category", True)
        AInch3 = 0
        ' When the jamb depth is blank, AInch3 stays 0. That keeps it below both recessed-sill
        ' jamb ranges, so no info link is chosen.
        If AFrac3 <> "" Then AInch3 = Frac2Num(AFrac3)
        ' Flags accumulate over all units, while text values such as WinOP3, PerfVal and SashMatl
        ' are overwritten, so the last matching unit in the list decides them.
        For tmpIndex = 0 To oSMG.WIDs.Count - 1
            If CC_IsFoldingDoorOrWindow(oSMG.WIDs(tmpIndex)) Then
                exteriorFoldingDoor = True
                PerfVal = GetQuestionCurrentBackEndValue(oSMG.WIDs(tmpIndex), "Performance", "Performance", True)
            End If

            If CC_IsVistaLuxeAL(oSMG.WIDs(tmpIndex)) Then vlAL = True
            If CC_IsUltra(oSMG.WIDs(tmpIndex)) Then ultra = True
            If CC_Is4500(oSMG.WIDs(tmpIndex)) Then four500 = True
            If CC_IsVivante(oSMG.WIDs(tmpIndex)) Then vi = True
            If CC_IsComponentPartsOtherComponent(oSMG.WIDs(tmpIndex)) Then otherComponent = True
            If CC_IsComponentPartsSaddle(oSMG.WIDs(tmpIndex)) Then saddleType = True
            If CC_IsComponentPartsSillOnly(oSMG.WIDs(tmpIndex)) Then standAloneComponentPartsSill = True
            If CC_IsCornerSection(oSMG.WIDs(tmpIndex)) Then stdAloneComponentPartsCornerSection = True
            If CC_IsTeutonicEntranceDoor(oSMG.WIDs(tmpIndex)) Then teutonicEntranceDoor = True
            If CC_IsCommercialDoor(oSMG.WIDs(tmpIndex)) Then commercialDoor = True
            If CC_IsStandAloneComponentPartsScreen(oSMG.WIDs(tmpIndex)) Then StandAloneComponentPartsScreen = True
            If CC_IsUserOnDevServer(oSMG.WIDs(tmpIndex)) Then IsUserOnDevServer = True
            If CC_IsFSCExteriorDoor(oSMG.WIDs(tmpIndex)) Then ExtFoldingDoor = True
            If CC_IsPivotDoor(oSMG.WIDs(tmpIndex)) Then pivot = True

            ' Sash material, hinging, panel thickness, operation and the derived flags are
            ' gathered only for units that pass CC_IsExteriorDoor.
            If CC_IsExteriorDoor(oSMG.WIDs(tmpIndex)) Then
                exteriorDoor = True

                'Check Sash Material
                UnitSashMatl3 = GetQuestionCurrentBackEndValue(oSMG.WIDs(tmpIndex), "Unit", "Sash Material", True)

                'Check Fire Label
                UnitFireLabel3 = GetQuestionCurrentBackEndValue(oSMG.WIDs(tmpIndex), "Unit", "Fire Label", True)
                'Check Hinging
                hinge3 = GetQuestionCurrentBackEndValue(oSMG.WIDs(tmpIndex), "Unit", "Hinging", True)
                ' Check Panel Thickness
                stile3 = GetQuestionCurrentBackEndValue(oSMG.WIDs(tmpIndex), "Unit", "Panel Thickness", True)
                SeriesLookup = ""
                'Check Operation
                WinOP3 = GetQuestionCurrentBackEndValue(oSMG.WIDs(tmpIndex), "Unit", "Operation", True)
                'Check Sidelite Operation
                SidelitePO3 = GetQuestionCurrentBackEndValue(oSMG.WIDs(tmpIndex), "Unit", "Sidelite Operation", True)
                'Check Performance
                PerfVal = GetQuestionCurrentBackEndValue(oSMG.WIDs(tmpIndex), "Performance", "Performance", True)
                'Check Unit Type
                SashMatl = GetQuestionCurrentBackEndValue(oSMG.WIDs(tmpIndex), "Unit", "Unit Type", True)


                If UnitSashMatl3 = "Fiberglass" Then fiberglassPanel = True
                If UnitSashMatl3.Contains("Steel") Then steelPanel = True
                If CC_IsNewKDoorPanels(oSMG.WIDs(tmpIndex)) Then newKPanel = True
                ' Any hinging other than L, R, AL or AR, for example "S" or "SDLT", sets hinge2.
                ' That rules out the HP and UltraOutswingImpact keys.
                If hinge3 <> "L" And hinge3 <> "R" And hinge3 <> "AL" And hinge3 <> "AR" Then hinge2 = True
                ' Any non-blank fire label other than "No" counts here. It selects the "FG1"
                ' combination key.
                If UnitFireLabel3 <> "No" And UnitFireLabel3 <> "" Then hurricaneImpact = True
                If stile3 = "2 1/4""" Then
                    stile2Point25 = True
                End If
                If strSeries = "Vivante Windows and Doors" And exteriorDoor Then
                    SeriesLookup = "Vivante Windows and Doors"
                End If

                If strSeries = "VistaLuxe Collection" And exteriorDoor And WinOP3 = "Inswing" Then
                    If hinge3 <> "SDLT" Or (hinge3 = "SDLT" And SidelitePO3 = "Fixed - Sash Set") Then
                        ctruline = True
                    ElseIf SidelitePO3 = "Fixed - Direct Set" Then
                        kPanel = True
                    End If
                End If

                ' For a 4500 exterior door, hinging "S" marks a stationary slider and any other
                ' hinging marks a mixed one. Across units, both flags can end up True.
                If four500 And exteriorDoor And hinge3 = "S" Then
                    sliderStat = True
                ElseIf four500 And exteriorDoor Then
                    sliderMix = True
                End If

                If oSMG.WIDs(tmpIndex).Width > 120 Then
                    Width48Over = True
                End If
            End If
        Next

        ' VistaLuxe AL exterior doors are left alone here unless a folding door is also present.
        If (exteriorDoor And Not vlAL) Or exteriorFoldingDoor Then
            DoorSill.Visible = True
            ' All answers are hidden first, so only those approved by a lookup below become
            ' visible again.
            DoorSill.HideAllAnswers()

            ' Plate path: no fiberglass, steel or folding units. The branch order decides the key.
            ' For an ultra outswing door with PerfVal "High Performance" and hinge "L", the
            ' strSeries branch fails because PerfVal contains "High", so the key becomes "HP".
            If Not fiberglassPanel And Not steelPanel And Not exteriorFoldingDoor Then
                DSPlateLeadFrame = ""
                If ultra And ExtFoldingDoor Then
                    DSPlateLeadFrame = "FSC"
                ElseIf Not PerfVal.Contains("Impact") And Not PerfVal.Contains("Hurricane Zone") And Not PerfVal.Contains("High") And SashMatl <> "Screen Only" Then
                    DSPlateLeadFrame = strSeries
                ElseIf WinOP3 = "Outswing" And PerfVal.Contains("High Performance") And ultra And Not hinge2 Then
                    DSPlateLeadFrame = "HP"
                ElseIf WinOP3 = "Outswing" And PerfVal.Contains("Impact") And ultra And Not hinge2 And Not four500 And Not vi Then
                    DSPlateLeadFrame = "UltraOutswingImpact"
                ElseIf (PerfVal.Contains("Impact") Or PerfVal.Contains("Hurricane Zone") Or PerfVal.Contains("High")) And Not four500 And Not vi Then
                    DSPlateLeadFrame = "Impact"
                ElseIf (PerfVal.Contains("Impact") Or PerfVal.Contains("Hurricane Zone")) And vi Then
                    DSPlateLeadFrame = "Vivante Impact"
                ElseIf (PerfVal.Contains("Impact") Or PerfVal.Contains("Hurricane Zone")) And four500 Then
                    DSPlateLeadFrame = "4500 Impact"
                ElseIf SashMatl = "Screen Only" Then
                    DSPlateLeadFrame = "Screen Only"
                End If

                ' Suffixes stack on the base key. For example, strSeries "X" with a direct-set
                ' sidelite on a Teutonic entrance door gives "X-DS Sidelite-Entrance Door".
                If SidelitePO3 = "Fixed - Direct Set" Then
                    DSPlateLeadFrame = DSPlateLeadFrame & "-DS Sidelite"
                ElseIf SashMatl = "Screen Only" And SidelitePO3.Contains("Venting") Then
                    DSPlateLeadFrame = DSPlateLeadFrame & "-Venting Sidelite"
                End If

                If teutonicEntranceDoor Then
                    DSPlateLeadFrame = DSPlateLeadFrame & "-Entrance Door"
                End If

                ' "-MIX" is added only when both stationary and mixed 4500 units exist, and
                ' "-STAT" when only stationary ones exist. With only mixed units, no suffix is
                ' added.
                If four500 And sliderStat And Not sliderMix Then
                    DSPlateLeadFrame = DSPlateLeadFrame & "-STAT"
                ElseIf four500 And sliderStat And sliderMix Then
                    DSPlateLeadFrame = DSPlateLeadFrame & "-MIX"
                End If

                ' The lookup always uses the first unit of the group, and an answer is shown only
                ' when the result is exactly "True".
                For Each DoorSillBumperSort In DoorSill.Answers
                    Ret = PK_LookupAttribute(oSMG.WIDs(0), "101", DSPlateLeadFrame, WinOP3, DoorSillBumperSort.BackendName)
                    If Ret = "True" Then
                        DoorSillBumperSort.Visible = True
                    End If

                    ' Only the Aluminum answer gets a help image, chosen by series and operation.
                    ' A kPanel VistaLuxe door takes the outswing image even when it opens inswing.
                    If WinOP3 = "Outswing" And strSeries <> "VistaLuxe Collection" Then
                        If DoorSillBumperSort.BackendName = "Aluminum" Then
                            DoorSillBumperSort.HelpImage = "QA\Milenix\Images\Sills\OutswingBumperSill.gif"
                        End If
                    ElseIf strSeries = "VistaLuxe Collection" And exteriorDoor And (WinOP3 = "Outswing" Or kPanel) Then
                        If DoorSillBumperSort.BackendName = "Aluminum" Then
                            DoorSillBumperSort.HelpImage = "QA\Milenix\Images\Sills\VL-OutswingSill.gif"
                        End If
                    ElseIf strSeries = "VistaLuxe Collection" And exteriorDoor And WinOP3 = "Inswing" Then
                        If DoorSillBumperSort.BackendName = "Aluminum" Then
                            DoorSillBumperSort.HelpImage = "QA\Milenix\Images\Sills\VL-InswingSill.gif"
                        End If
                    End If

                    ' When one group holds both a ctruline and a kPanel unit, this runs after the
                    ' images above and replaces them with the combined inswing/outswing image.
                    If kPanel And ctruline Then
                        If DoorSillBumperSort.BackendName = "Aluminum" Then
                            DoorSillBumperSort.HelpImage = "QA\Milenix\Images\Sills\VL-InswingOutswingSill.gif"
                        End If
                    End If

                    If teutonicEntranceDoor AndAlso DoorSillBumperSort.BackendName = "ADA-compliant w/ Thermal Break" Then
                        DoorSillBumperSort.HelpImage = "QA\Milenix\Images\Sills\Teutonic ADA Thermal Break Sill.jpg"
                    End If
                Next

                ' The wood cap is withdrawn for 2 1/4" panels, or when any exterior door unit is
                ' wider than 120, even if the lookup approved it.
                If DoorSill.Answers("Adjustable Wood Cap") IsNot Nothing AndAlso DoorSill.Answers("Adjustable Wood Cap").Visible And (stile2Point25 Or Width48Over) Then
                    DoorSill.Answers("Adjustable Wood Cap").Visible = False
                End If
                ' Screen component parts undo the lookup filtering and offer every answer.
                If StandAloneComponentPartsScreen Then
                    DoorSill.Visible = True
                    DoorSill.ShowAllAnswers()
                End If
            Else
                ' Combination path: fiberglass, steel or folding units. VistaLuxe AL comes first,
                ' then folding doors (impact or standard), then fire-labelled units, then steel
                ' and new K panels split by operation, and finally the FG3 default.
                DSComboLeadFrame = ""
                If vlAL Then
                    DSComboLeadFrame = "VLAL1"
                ElseIf exteriorFoldingDoor And (PerfVal.Contains("Impact") Or PerfVal.Contains("Hurricane Zone") Or PerfVal.Contains("High")) Then
                    DSComboLeadFrame = "FD2"
                ElseIf exteriorFoldingDoor Then
                    DSComboLeadFrame = "FD1"
                ElseIf hurricaneImpact Then
                    DSComboLeadFrame = "FG1"
                ElseIf steelPanel Then
                    If WinOP3 = "Inswing" Then
                        DSComboLeadFrame = "ST1"
                    Else
                        DSComboLeadFrame = "ST2"
                    End If
                ElseIf newKPanel Then
                    If WinOP3 = "Inswing" Then
                        DSComboLeadFrame = "2014FG-I"
                    Else
                        DSComboLeadFrame = "2014FG-O"
                    End If
                Else
                    If WinOP3 = "Inswing" Then
                        DSComboLeadFrame = "FG3-I"
                    Else
                        DSComboLeadFrame = "FG3-O"
                    End If
                End If
                ' A current "Bronze Adjustable" answer is swapped for "Adjustable Wood Cap" when
                ' both answers exist. The swap happens before the lookup changes visibility.
                If Not DoorSill.Answers("Bronze Adjustable") Is Nothing Then
                    If Not DoorSill.CurrentAnswer Is Nothing Then
                        If DoorSill.CurrentAnswer Is DoorSill.Answers("Bronze Adjustable") Then
                            If Not DoorSill.Answers("Adjustable Wood Cap") Is Nothing Then
                                DoorSill.CurrentAnswer = DoorSill.Answers("Adjustable Wood Cap")
                            End If
                        End If
                    End If
                End If

                If DSComboLeadFrame <> "" Then
                    DoorSill.HideAllAnswers()
                    For Each DoorSillBumperSort2 In DoorSill.Answers
                        ' Table "119" is keyed by the combination code and the answer's backend
                        ' name, with "-" as the last argument.
                        SillLookupVal = PK_LookupAttribute(oSMG.WIDs(0), "119", DSComboLeadFrame, DoorSillBumperSort2.BackendName, "-")
                        If SillLookupVal = "True" Then
                            DoorSillBumperSort2.Visible = True
                            If WinOP3 = "Outswing" AndAlso DoorSillBumperSort2.BackendName = "Aluminum" Then
                                DoorSillBumperSort2.HelpImage = "QA\Milenix\Images\Sills\OutswingBumperSill.gif"
                            End If

                            If exteriorFoldingDoor And DoorSillBumperSort2.BackendName.Contains("Recessed") Then
                                ' Recessed-sill links depend on jamb depth. A 7" jamb gets the
                                ' 6.5625–8.5 sheet, and 9" gets the 8.5625-and-over sheet. Depths
                                ' below 6.5625, or between 8.5 and 8.5625, get no link.
                                If AInch3 >= 6.5625 And AInch3 <= 8.5 Then
                                    DoorSillBumperSort2.InfoLinkURL = GetInfoLinkURL("FoldingDoorRecessedSill6.5625-8.5Jamb.pdf")
                                ElseIf AInch3 >= 8.5625 Then
                                    DoorSillBumperSort2.InfoLinkURL = GetInfoLinkURL("FoldingDoorRecessedSill8.5625andOverJamb.pdf")
                                End If
                            End If
                            ' The icon and tooltip are set on every visible answer, whether or not
                            ' a link was assigned above.
                            DoorSillBumperSort2.InfoLinkIconURL = "QA\Milenix\Images\General\InfoLinkIcon.ico"
                            DoorSillBumperSort2.InfoLinkToolTipMessage = "Recessed Sill Information"

                            ' Fire-rated help images depend on steel panels and operation, and
                            ' each operation has its own set of answer names.
                            If steelPanel And WinOP3 = "Inswing" Then
                                If DoorSillBumperSort2.BackendName = "Adjustable (Fire Rated Unit)" Then
                                    DoorSillBumperSort2.HelpImage = "QA\Milenix\Images\Sills\Fire Rated Adjustable Sill.gif"
                                ElseIf DoorSillBumperSort2.BackendName = "ADA-compliant w/ Thermal Break (Fire Rated Unit)" Then
                                    DoorSillBumperSort2.HelpImage = "QA\Milenix\Images\Sills\Fire Rated Inswing ADA.gif"
                                End If
                            ElseIf steelPanel And WinOP3 = "Outswing" Then
                                If DoorSillBumperSort2.BackendName = "Bumper (Fire Rated Unit)" Then
                                    DoorSillBumperSort2.HelpImage = "QA\Milenix\Images\Sills\Fire Rated Bumper Sill.gif"
                                ElseIf DoorSillBumperSort2.BackendName = "ADA-compliant w/ Thermal Break (Fire Rated Unit)" Then
                                    DoorSillBumperSort2.HelpImage = "QA\Milenix\Images\Sills\Fire Rated Outswing ADA.gif"
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If

        ' dsList gathers the answer names handed to ValidateInternalAnswers. "Aluminum Low
        ' Profile" is listed only when that answer exists and the first unit is not authorized for
        ' it.
        If DoorSill.Answers("Aluminum Low Profile") IsNot Nothing AndAlso Not CC_IsLowProfileSillAuthorized(oSMG.WIDs(0)) Then
            dsList.Add("Aluminum Low Profile")
        End If

        dsList.Add("Custom Species Wood Sill")

        If (otherComponent Or saddleType Or (exteriorDoor And stdAloneComponentPartsCornerSection And SashMatl = "Sash Only")) AndAlso Not DoorSill Is Nothing Then
            DoorSill.Visible = False
        End If
        ' A stand-alone sill part cannot be ordered with "No Sill".
        If standAloneComponentPartsSill AndAlso DoorSill.Answers("No Sill") IsNot Nothing Then
            DoorSill.Answers("No Sill").Visible = False
        End If
        ' Commercial doors replace all earlier filtering with the ADA answers and "No Sill",
        ' whichever of them exist.
        If commercialDoor Then
            DoorSill.HideAllAnswers()
            If DoorSill.Answers("ADA-compliant w/ Thermal Break") IsNot Nothing Then
                DoorSill.Answers("ADA-compliant w/ Thermal Break").Visible = True
            End If
            If DoorSill.Answers("ADA-compliant w/o Thermal Break") IsNot Nothing Then
                DoorSill.Answers("ADA-compliant w/o Thermal Break").Visible = True
            End If
            If DoorSill.Answers("No Sill") IsNot Nothing Then
                DoorSill.Answers("No Sill").Visible = True
            End If
        End If

        ' Pivot doors that are not VistaLuxe AL force the question visible and offer only the
        ' thermal-break ADA answer and "No Sill". In that case "No Sill" is also added to the
        ' validation list.
        If pivot And Not vlAL Then
            DoorSill.Visible = True
            DoorSill.HideAllAnswers()
            If DoorSill.Answers("ADA-compliant w/ Thermal Break") IsNot Nothing Then
                DoorSill.Answers("ADA-compliant w/ Thermal Break").Visible = True
            End If
            If DoorSill.Answers("No Sill") IsNot Nothing Then
                DoorSill.Answers("No Sill").Visible = True
                dsList.Add("No Sill")
            End If

        End If

        If DoorSill IsNot Nothing Then
            ' WinOP3 is the value from the last exterior door unit, and the CGImyQ test uses the
            ' first unit of the group.
            If WinOP3 = "Inswing" AndAlso CC_IsCGImyQ(oSMG.WIDs(0)) Then
                DoorSill.SetCurrentAnswer("Adjustable Wood Cap") 'Need to pre-select this answer for the inswing CGImyQ entrance door
                DoorSill.AnsweredBy = AnsweredBy.System 'for this system answer function to work on POS
            End If
        End If

        'Add the answers to the list to be validated
        ValidateInternalAnswers(oSMG.WIDs(0), DoorSill, dsList)

        ' Runs last, so it validates the visibility and current answer left by every override
        ' above.
        ValidateCurrentQuestion(DoorSill, SourceWrap, oSMG)

    End Sub
#End Region

End Class
