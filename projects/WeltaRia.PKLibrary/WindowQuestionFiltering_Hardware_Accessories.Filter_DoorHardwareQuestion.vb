' Decides which answers of a door hardware question a window may offer, and may then hide the
' whole question or change its current answer. Filter_DoorHardwareQuestion reads backend values
' from the window's Unit and Performance questions and many CC_ classification flags. It then
' picks one key in an ordered If chain and shows only the answers that attribute table 132 marks
' True for that key. Later stages hide or reveal named answers, apply production-date rules to
' historical units, swap the current answer under translation and property bag checks, and finish
' with two validation calls. All results live on the passed Question, so each stage can undo the
' one before it, and reordering the stages changes the outcome.
Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary

#Region "Hardware-Accessories"
#Region "Door Hardware"
    ''' <summary>
    ''' This sets which door hardware answers are visible for SourceWindow, then may replace or
    ''' reset the current answer. The order is a base key chosen from unit flags, an attribute table
    ''' filter, rule-based hides and reveals, historical date rules, and finally answer swaps and
    ''' validation. A Nothing question does nothing.
    ''' </summary>
    Private Sub Filter_DoorHardwareQuestion(ByVal SourceWindow As AWindow, ByRef DoorHardware As Question)

        ' The Is flags filled from CC_ calls are never changed after they are set. IsGroupRules is
        ' the exception: it starts False and is set from the locking stile check once the key is
        ' known.
        Dim IsExteriorDoor As Boolean
        Dim IsCommercialDoor As Boolean
        Dim IsCenterOpen As Boolean
        Dim IsClassic As Boolean
        Dim IsFrenchHinged As Boolean
        Dim IsTransom As Boolean
        Dim IsCornerSection As Boolean
        Dim IsDummyLockHinged As Boolean
        Dim IsFoldingDoor As Boolean
        Dim IsSingleManual As Boolean
        Dim IsDoubleManual As Boolean
        Dim IsOneWide As Boolean
        Dim IsAllStat As Boolean
        Dim IsSlidingDoor As Boolean
        Dim IsPivotDoor As Boolean
        Dim IsLiftandSlide As Boolean
        Dim IsMultiSlide As Boolean
        Dim IsImpact As Boolean
        Dim IsGroupRules As Boolean
        Dim IsCompPart As Boolean
        Dim IsUser101 As Boolean
        Dim IsUltra As Boolean
        Dim IsLatitude As Boolean
        Dim IsForgent As Boolean
        Dim Is4500 As Boolean
        Dim IsVivante As Boolean
        Dim IsWindquest As Boolean
        Dim IsVistaLuxe As Boolean
        Dim IsVistaLuxeAL As Boolean
        Dim IsTeutonicEntranceDoor As Boolean
        Dim VentingSidelite As Boolean
        Dim StandardFiltering As Boolean
        Dim CenterOpenMultiPoint As Boolean
        Dim FSCExteriorDoor As Boolean
        Dim FSCSlidingDoor As Boolean
        Dim LeftHingedMultiSlideDoor As Boolean
        Dim RightHingedMultiSlideDoor As Boolean
        Dim LeftHingedPocketDoor As Boolean
        Dim RightHingedPocketDoor As Boolean
        Dim TiltSlide As Boolean
        Dim Under338Stile As Boolean
        Dim StandardSinglePoint As Boolean
        ' AnswerString, ActiveInactive and StrArray carry state from one stage to the next. The
        ' other strings hold backend values read once from the window.
        Dim AnswerString As String
        Dim SashStyle As String
        Dim RiseManType As String
        Dim ComponentPart As String
        Dim UnitTypeDoorHardware As String
        Dim ManufacturingLine As String
        Dim ModelDoorHardware As String
        Dim SubUnitTypeDoorHardware As String
        Dim OperationDoorHardware As String
        Dim VintageDoorHardware As String
        Dim SashMaterial As String
        Dim HingingDoorHardware As String
        Dim ProductLineDoorHardware As String
        Dim UnitHeightDoorHardware As Single
        Dim MasterUnitWidth As Single
        Dim MasterUnitHeight As Single
        Dim ActiveInactive As String
        ' StrArray is created empty here, and only the two VistaLuxe blocks add names to it before
        ' it is handed to ValidateInternalAnswers.
        Dim StrArray As List(Of String) = New List(Of String)()
        Dim FilterAnswerName As String
        ' SubUnit is the loop variable for the panel sub-unit loop, and aAnswer the one for the
        ' table 132 loop.
        Dim SubUnit As AWindow
        Dim aAnswer As Answer
        Dim HingedDoor As String

        ' From here on SourceWindow is used without a Nothing check, so callers must pass a
        ' window.
        If DoorHardware Is Nothing Then Exit Sub
        'RFA-1780
        Dim layoutPanelWidth As Single = Nothing
        ' layoutPanelWidth starts as 0, since Nothing converts to 0 for a Single. When the window
        ' has no parent window set or no "Number of Panels Wide" layout question, it stays 0. The
        ' tests for widths 1, 2 and 4 further down then all fail.
        If SourceWindow.ParentWindowset IsNot Nothing AndAlso SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
            layoutPanelWidth = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If
        'End of RFA-1780

        Dim DoorHingingManualLine As Boolean


        ' AnswerString becomes the key for attribute table 132. It stays empty when no branch of
        ' the key chain assigns it.
        AnswerString = ""

        ' Each value is the current backend value of a named question in the given group. Unit
        ' Type, Sub Unit Type, Hinging and Operation drive the key chain and the single-sash
        ' lookups. Component Part is both compared whole and searched with Contains.
        UnitTypeDoorHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        ModelDoorHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        SubUnitTypeDoorHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
        OperationDoorHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
        HingingDoorHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
        SashMaterial = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        ComponentPart = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part", True)
        ' SashStyle is filled from the Performance question, and RiseManType from the Sash Style
        ' question. The checks below for "Impact", "High Performance" and the Z Sash sizes depend
        ' on this pairing.
        SashStyle = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True)
        RiseManType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Style", True)
        ProductLineDoorHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Production", True)
        VintageDoorHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True)
        ' ManufacturingLine holds the answer to "Factory Install Into Another Line". Later code
        ' compares it with "Yes" to give a single sash lock answers that a sash not installed into
        ' another line does not get, as in the electronic multi-point and VistaLuxe French-hinged
        ' steps.
        ManufacturingLine = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Factory Install Into Another Line", True)
        UnitHeightDoorHardware = SourceWindow.Height

        IsExteriorDoor = CC_IsExteriorDoor(SourceWindow)
        IsCommercialDoor = CC_IsCommercialDoor(SourceWindow)
        IsSlidingDoor = CC_IsSlidingDoor(SourceWindow)
        IsLiftandSlide = CC_IsLiftandSlide(SourceWindow)
        IsMultiSlide = CC_IsMultiSlide(SourceWindow)
        IsPivotDoor = CC_IsPivotDoor(SourceWindow)
        IsCenterOpen = CC_IsCenterOpen(SourceWindow)
        ' This is true only for the Viewport model. It keeps Viewport units out of the SP1 family
        ' and SP6 keys.
        DoorHingingManualLine = (ModelDoorHardware = "Viewport")
        IsFrenchHinged = CC_IsFrenchHinged(SourceWindow)
        IsImpact = CC_IsImpact(SourceWindow)
        IsDummyLockHinged = CC_IsDummyLockHinged(SourceWindow)
        IsOneWide = CC_IsOneWide(SourceWindow)
        IsAllStat = CC_IsAllStat(SourceWindow)
        IsTransom = CC_IsTransom(SourceWindow)
        IsCornerSection = CC_IsCornerSection(SourceWindow)
        IsFoldingDoor = CC_IsFoldingDoorOrWindow(SourceWindow)
        IsSingleManual = CC_IsSingleManual(SourceWindow)
        IsDoubleManual = CC_IsDoubleManual(SourceWindow)
        IsUser101 = CC_IsUserOnDevServer(SourceWindow)
        IsCompPart = CC_IsComponentPartsHardware(SourceWindow)
        IsUltra = CC_IsUltra(SourceWindow)
        IsClassic = CC_IsClassic(SourceWindow)
        IsLatitude = CC_IsLatitude(SourceWindow)
        IsWindquest = CC_IsWindquest(SourceWindow)
        IsForgent = CC_IsForgent(SourceWindow)
        Is4500 = CC_Is4500(SourceWindow)
        IsVivante = CC_IsVivante(SourceWindow)
        IsVistaLuxe = CC_IsVistaLuxe(SourceWindow)
        IsVistaLuxeAL = CC_IsVistaLuxeAL(SourceWindow)
        TiltSlide = CC_IsTiltSlideDoor(SourceWindow)
        Under338Stile = CC_IsUnder338Stile(SourceWindow)
        IsTeutonicEntranceDoor = CC_IsTeutonicEntranceDoor(SourceWindow)
        VentingSidelite = CC_IsVentingSidelite(SourceWindow)
        FSCExteriorDoor = CC_IsFSCExteriorDoor(SourceWindow)
        FSCSlidingDoor = CC_IsFSCSlidingDoor(SourceWindow)
        ' These three flags are cleared before the tests below. The tests only ever set them to
        ' True, so any one matching test is enough and their order among themselves does not
        ' matter.
        StandardFiltering = False
        CenterOpenMultiPoint = False
        StandardSinglePoint = False
        ' Folding doors take part in the standard filtering only when they are not VistaLuxe AL.
        ' Any unit outside this list is hidden at 164.
        If (IsExteriorDoor) Or (IsSlidingDoor) Or (IsLiftandSlide) Or (IsMultiSlide) Or
                (IsFoldingDoor = True And Not IsVistaLuxeAL = True) Or (TiltSlide = True) Or (IsPivotDoor = True) Then
            StandardFiltering = True
        End If
        ' StandardSinglePoint matters only in the exit test, where it lets a unit whose Unit Type
        ' is none of the six listed keep the question. For example, a sliding door whose Component
        ' Part is "Lock Handle" passes that part of the exit test, whatever its Unit Type.
        If (ComponentPart = "Dummy Handle" Or ComponentPart = "Lock Handle") And IsSlidingDoor = True Then
            StandardSinglePoint = True
        End If
        If (ComponentPart = "Handleset") And IsExteriorDoor Then
            StandardSinglePoint = True
        End If
        If _
            (ComponentPart.Contains("Handleset") Or ComponentPart = "Multi Point Center Gear" Or ComponentPart = "Multi Point Strike" Or ComponentPart = "Mortise Latch") And IsSlidingDoor = True _
            And CenterOpenMultiPoint = False Then
            StandardSinglePoint = True
        End If
        ' This test has no door type condition. A Handleset, Center Gear, Multi Point Extension or
        ' Strike Plate therefore sets the flag for any unit, and Contains also matches longer
        ' names that include "Handleset".
        If (ComponentPart.Contains("Handleset") Or ComponentPart = "Center Gear" Or ComponentPart = "Multi Point Extension" Or ComponentPart = "Strike Plate") Then
            StandardSinglePoint = True
        End If
        ' Windquest, Latitude and Forgent units use the center-open multi-point keys (XD5, XD6,
        ' SP2, SP3, SP4) instead of the XD1 and SP1 families.
        If IsWindquest Or IsLatitude Or IsForgent Then
            CenterOpenMultiPoint = True
        End If
        ' Returning here hides the whole question and skips all filtering, translation and
        ' validation below. Unit types outside the listed six, such as "Component Part Kit",
        ' continue only when StandardSinglePoint was set above.
        If IsAllStat Or (StandardFiltering = False) Or (
            Not (
                (UnitTypeDoorHardware = "Complete Unit") Or
                (UnitTypeDoorHardware = "Mull Kit") Or
                (UnitTypeDoorHardware = "Sash Only") Or
                (UnitTypeDoorHardware = "Frame Only") Or
                (UnitTypeDoorHardware = "Astragal Only") Or
                (UnitTypeDoorHardware = "Sill Only") Or
                (StandardSinglePoint = True)
            )
        ) Or (IsVistaLuxeAL = True And IsMultiSlide = True) Then
            ' Hiding here returns before the key is built, so the individual answers keep whatever
            ' visibility they had on entry.
            DoorHardware.Visible = False
            Exit Sub
        End If
        ' Each pair of flags is cleared before its helper call and read afterwards. They tell
        ' whether a partial multi-slide or folding sash is the left- or right-hinged one. They
        ' feed the HingedDoor tests below and the MS3 and FD2 keys.
        LeftHingedMultiSlideDoor = False
        RightHingedMultiSlideDoor = False
        GetMultiSlideSashOnlyInfo_DoorHardware(SourceWindow, LeftHingedMultiSlideDoor, RightHingedMultiSlideDoor)
        LeftHingedPocketDoor = False
        RightHingedPocketDoor = False
        GetFoldingDoorWindowSashOnlyInfo_DoorHardware(SourceWindow, LeftHingedPocketDoor, RightHingedPocketDoor)
        ' HingedDoor starts as "Yes", and each test below can only switch it to "No", so a single
        ' matching rule is enough to hide the question.
        HingedDoor = "Yes"

        If DoorHardware IsNot Nothing Then
            ' Advantage series, lift-and-slide, transoms and exterior corner sections never get
            ' door hardware.
            If SourceWindow.SeriesName.ToString.Contains("Advantage") Then HingedDoor = "No"
            If IsLiftandSlide Then HingedDoor = "No"
            ' A center-open sliding unit that is frame-only, for example one with IsLatitude set,
            ' loses the question here.
            If UnitTypeDoorHardware = "Frame Only" And IsSlidingDoor And CenterOpenMultiPoint = True Then HingedDoor = "No"
            ' A folding door that is not a component part loses the question when it has no manual
            ' hinging. It also loses it when a partial sash is not pocket-hinged, or when it is
            ' frame-only and center-open.
            If IsFoldingDoor = True And IsCompPart = False And (IsSingleManual = False And IsDoubleManual = False Or (UnitTypeDoorHardware = "Sash Only" And SubUnitTypeDoorHardware <> "All" And LeftHingedPocketDoor = False And RightHingedPocketDoor = False) Or (UnitTypeDoorHardware = "Frame Only" And IsCenterOpen = True)) Then HingedDoor = "No"
            If IsTransom = True Then HingedDoor = "No"
            ' A partial multi-slide sash keeps the question only if it is the left- or
            ' right-hinged panel.
            If IsMultiSlide = True And ((UnitTypeDoorHardware = "Sash Only" And SubUnitTypeDoorHardware <> "All" And LeftHingedMultiSlideDoor = False And RightHingedMultiSlideDoor = False) Or (UnitTypeDoorHardware = "Frame Only" And IsCenterOpen = True)) Then HingedDoor = "No"
            ' Corner sections of other door types keep the question at this step. A multi-slide
            ' corner section is narrowed through the "NO" key instead.
            If IsExteriorDoor = True Then
                If IsCornerSection = True Then
                    HingedDoor = "No"
                End If
            End If
            ' Unlike the exit at 176, hiding here does not return. Answer filtering, answer swaps
            ' and validation still run on the hidden question.
            If HingedDoor = "No" Then
                DoorHardware.Visible = False
            End If
        End If
        ' This chain picks one key for the attribute table lookup at 443, and the first matching
        ' branch wins. Moving a branch changes which key a unit gets. For example, the Ultra FSC
        ' tests must stay ahead of the generic exterior and sliding tests, which would otherwise
        ' match the same units.
        If IsVistaLuxeAL And IsPivotDoor Then
            ' VistaLuxe AL pivot doors take MPT whatever their unit type, because this test comes
            ' before the general pivot branch.
            AnswerString = "MPT"
        ElseIf (IsVistaLuxeAL And IsExteriorDoor) Then
            ' VistaLuxe AL exterior doors take the MPT keys when one-wide and the MPTF keys
            ' otherwise, with -FO or -SO for frame or sash only. A Mull Kit or Astragal Only unit
            ' matches no inner case, yet this branch still wins. AnswerString then stays empty and
            ' the table filter is skipped.
            If IsOneWide Then
                If (UnitTypeDoorHardware = "Complete Unit") Then
                    AnswerString = "MPT"
                ElseIf (UnitTypeDoorHardware = "Frame Only") Then
                    AnswerString = "MPT-FO"
                ElseIf (UnitTypeDoorHardware = "Sash Only") Then
                    AnswerString = "MPT-SO"
                End If
            Else
                If (UnitTypeDoorHardware = "Complete Unit") Then
                    AnswerString = "MPTF"
                ElseIf (UnitTypeDoorHardware = "Frame Only") Then
                    AnswerString = "MPTF-FO"
                ElseIf (UnitTypeDoorHardware = "Sash Only") Then
                    AnswerString = "MPTF-SO"
                End If
            End If
        ElseIf (IsPivotDoor And IsVistaLuxeAL = False) Then
            ' Non-AL pivot doors take PVT-F or PVT-S for frame or sash only, and PVT for every
            ' other unit type, including Mull Kit.
            If UnitTypeDoorHardware = "Frame Only" Then
                AnswerString = "PVT-F"
            ElseIf UnitTypeDoorHardware = "Sash Only" Then
                AnswerString = "PVT-S"
            Else
                AnswerString = "PVT"
            End If
        ElseIf IsUltra And FSCExteriorDoor And IsFrenchHinged And UnitTypeDoorHardware = "Astragal Only" Then
            ' The Ultra FSC exterior branches follow the same order as the XD family below:
            ' astragal-only French first, then plain French, then impact, then dummy-lock French.
            ' For example, a French-hinged Ultra FSC impact door with IsDummyLockHinged True that
            ' is not astragal-only takes FSCMPT, because the impact test comes before the FSCXD2
            ' test.
            AnswerString = "FSCXD1-A"
        ElseIf IsUltra And FSCExteriorDoor And IsFrenchHinged And IsDummyLockHinged = False And IsImpact = False Then
            AnswerString = "FSCXD1"
        ElseIf IsUltra And FSCExteriorDoor And IsImpact Then
            AnswerString = "FSCMPT"
        ElseIf IsUltra And FSCExteriorDoor And UnitTypeDoorHardware <> "Frame Only" And IsFrenchHinged And IsDummyLockHinged Then
            AnswerString = "FSCXD2"
        ElseIf CenterOpenMultiPoint = False And FSCExteriorDoor And VentingSidelite = False And UnitTypeDoorHardware <> "Frame Only" And SashMaterial.Contains("Steel") = False Then
            ' Unlike the branches around it, this one does not test IsUltra. Any FSC exterior door
            ' that reaches it takes FSCXD4 if it is not center-open, not a venting sidelite, not
            ' frame-only and not steel.
            AnswerString = "FSCXD4"
        ElseIf IsUltra And FSCExteriorDoor And UnitTypeDoorHardware = "Frame Only" And SashMaterial <> "Fiberglass" Then
            ' An FSC frame-only door takes FSCXDF only when it is Ultra and its sash material is
            ' not "Fiberglass". A fiberglass one does not match and goes on to the later branches.
            AnswerString = "FSCXDF"
        ElseIf IsUltra And FSCSlidingDoor And UnitTypeDoorHardware = "Astragal Only" And IsImpact = False And IsCompPart = False Then
            ' Ultra FSC sliding doors take FSCSP1-A when astragal-only, FSCSP1 for other units
            ' that are not sash-only, FSCSP1-S when sash-only, and FSCSP5 when impact. The first
            ' two exclude component parts, so a non-impact component part that is not sash-only
            ' passes all four.
            AnswerString = "FSCSP1-A"
        ElseIf IsUltra And FSCSlidingDoor And UnitTypeDoorHardware <> "Sash Only" And IsImpact = False And IsCompPart = False Then
            AnswerString = "FSCSP1"
        ElseIf IsUltra And FSCSlidingDoor And UnitTypeDoorHardware = "Sash Only" And IsImpact = False Then
            AnswerString = "FSCSP1-S"
        ElseIf IsUltra And FSCSlidingDoor And IsImpact Then
            AnswerString = "FSCSP5"
        ElseIf IsVivante Then
            ' Every Vivante unit that reaches this point takes ARI, whatever its door type or unit
            ' type.
            AnswerString = "ARI"
        ElseIf Is4500 Then
            ' Inside the 4500 branch the tilt-slide sash sizes come first, then exterior, entrance
            ' and sliding. A 4500 unit that matches none of them keeps an empty key. Because the
            ' outer branch has already won, no later branch is tried.
            If TiltSlide And RiseManType = "60mm Z Sash" Then
                AnswerString = "4500-60mm"
            ElseIf TiltSlide And RiseManType = "74mm Z Sash" Then
                AnswerString = "4500-74mm"
            ElseIf TiltSlide And RiseManType = "98mm Z Sash" Then
                AnswerString = "4500-98mm"
            ElseIf IsExteriorDoor And IsTeutonicEntranceDoor = False Then
                AnswerString = "4500XD"
            ElseIf IsTeutonicEntranceDoor Then
                AnswerString = "4500ENT"
            ElseIf IsSlidingDoor Then
                AnswerString = "FOR"
            End If
        ElseIf CenterOpenMultiPoint = False And IsExteriorDoor And IsFrenchHinged And UnitTypeDoorHardware = "Astragal Only" Then
            ' The general XD family applies only when CenterOpenMultiPoint is False. Trace a
            ' complete-unit exterior door that is not French-hinged, not impact, not a venting
            ' sidelite and not steel: each earlier test fails and it takes XD4.
            AnswerString = "XD1-A"
        ElseIf CenterOpenMultiPoint = False And IsExteriorDoor And IsFrenchHinged And IsDummyLockHinged = False And IsImpact = False Then
            AnswerString = "XD1"
        ElseIf CenterOpenMultiPoint = False And IsExteriorDoor And IsImpact Then
            AnswerString = "MPT"
        ElseIf CenterOpenMultiPoint = False And IsExteriorDoor And UnitTypeDoorHardware <> "Frame Only" And IsFrenchHinged And IsDummyLockHinged = True Then
            AnswerString = "XD2"
        ElseIf CenterOpenMultiPoint = False And IsExteriorDoor And VentingSidelite = False And UnitTypeDoorHardware <> "Frame Only" And SashMaterial.Contains("Steel") = False Then
            AnswerString = "XD4"
        ElseIf IsExteriorDoor And SashMaterial.Contains("Steel") Then
            ' The steel test has no CenterOpenMultiPoint condition. Any steel exterior door that
            ' gets this far takes ST1, including a center-open one whose XD5 or XD6 branch comes
            ' later.
            AnswerString = "ST1"
        ElseIf CenterOpenMultiPoint = False And IsExteriorDoor And UnitTypeDoorHardware = "Frame Only" And SashMaterial <> "Fiberglass" Then
            ' Frame-only non-steel doors split on SashMaterial: "Fiberglass" takes XDFF and any
            ' other material takes XDF.
            AnswerString = "XDF"
        ElseIf (CenterOpenMultiPoint = False And IsExteriorDoor And UnitTypeDoorHardware = "Frame Only" And SashMaterial = "Fiberglass") Then
            AnswerString = "XDFF"
        ElseIf (CenterOpenMultiPoint = True And IsExteriorDoor And IsFrenchHinged And IsDummyLockHinged And
            (UnitTypeDoorHardware = "Complete Unit" Or
            UnitTypeDoorHardware = "Mull Kit" Or
            (UnitTypeDoorHardware = "Sash Only" And SubUnitTypeDoorHardware = "All"))) Then
            ' A center-open exterior door counts as a full unit when it is a complete unit, a mull
            ' kit, or a sash only with sub unit All. A full unit takes XD5 when it is both French
            ' and dummy-lock hinged, and XD6 otherwise. A frame-only one takes XD6-F and a single
            ' sash XD6-S.
            AnswerString = "XD5"
        ElseIf (CenterOpenMultiPoint = True And IsExteriorDoor And
            (UnitTypeDoorHardware = "Complete Unit" Or
            UnitTypeDoorHardware = "Mull Kit" Or
            (UnitTypeDoorHardware = "Sash Only" And SubUnitTypeDoorHardware = "All"))) Then
            AnswerString = "XD6"
        ElseIf (CenterOpenMultiPoint = True And IsExteriorDoor And UnitTypeDoorHardware = "Frame Only") Then
            AnswerString = "XD6-F"
        ElseIf (CenterOpenMultiPoint = True And IsExteriorDoor And UnitTypeDoorHardware = "Sash Only") Then
            AnswerString = "XD6-S"
        ElseIf (CenterOpenMultiPoint = False And IsClassic = False And IsSlidingDoor And UnitTypeDoorHardware = "Astragal Only" And DoorHingingManualLine = False And IsImpact = False And IsCompPart = False) Then
            ' The SP1 family skips Classic units and Viewport units (DoorHingingManualLine). Only
            ' its astragal-only branch checks IsImpact, so a non-Classic impact sliding door that
            ' reaches SP1 or SP1-S still takes that key.
            AnswerString = "SP1-A"
        ElseIf (CenterOpenMultiPoint = False And IsClassic = False And IsSlidingDoor And UnitTypeDoorHardware <> "Sash Only" And DoorHingingManualLine = False And IsCompPart = False) Then
            AnswerString = "SP1"
        ElseIf (CenterOpenMultiPoint = False And IsClassic = False And IsSlidingDoor And UnitTypeDoorHardware = "Sash Only" And DoorHingingManualLine = False) Then
            AnswerString = "SP1-S"
        ElseIf CenterOpenMultiPoint = False And IsSlidingDoor And IsImpact = False And UnitTypeDoorHardware <> "Sash Only" And IsCompPart = False Then
            ' Non-impact sliding units that the SP1 family skipped, such as Classic or Viewport
            ' ones, take VP1, or VP1-S when sash-only. A Classic impact unit skips both and takes
            ' SP6 further down.
            AnswerString = "VP1"
        ElseIf CenterOpenMultiPoint = False And IsSlidingDoor And IsImpact = False And UnitTypeDoorHardware = "Sash Only" Then
            AnswerString = "VP1-S"
        ElseIf CenterOpenMultiPoint = True And
            IsSlidingDoor And
            IsLatitude = True And
            layoutPanelWidth = 2 And (
            UnitTypeDoorHardware = "Complete Unit" Or
            UnitTypeDoorHardware = "Mull Kit" Or
            (UnitTypeDoorHardware = "Sash Only" And SubUnitTypeDoorHardware = "All")) Then
            ' For sliding doors with IsLatitude set, the key depends on layoutPanelWidth: 2 gives
            ' the SP2 keys and 4 gives the SP3 keys. Sliding doors with IsWindquest set take the
            ' SP4 keys at any width. A dummy or lock handle on an IsLatitude door matches the SP2
            ' handle branch, which does not test width, so it takes SP2 even at width 4.
            ' IsLatitude sliding units at any other width, including 0 when the layout question is
            ' missing, match none of these branches.
            AnswerString = "SP2"
        ElseIf (CenterOpenMultiPoint = True And
                IsSlidingDoor And
                IsLatitude = True And
                (ComponentPart = "Dummy Handle" Or ComponentPart = "Lock Handle")) Then
            AnswerString = "SP2"
        ElseIf CenterOpenMultiPoint = True And IsSlidingDoor And IsLatitude = True And
                layoutPanelWidth = 2 And UnitTypeDoorHardware = "Sash Only" Then
            AnswerString = "SP2-S"

        ElseIf CenterOpenMultiPoint = True And
            IsSlidingDoor And
            IsWindquest = True And (
            UnitTypeDoorHardware = "Complete Unit" Or
            UnitTypeDoorHardware = "Mull Kit" Or
            (UnitTypeDoorHardware = "Sash Only" And SubUnitTypeDoorHardware = "All")) Then
            AnswerString = "SP4"
        ElseIf CenterOpenMultiPoint = True And
            IsSlidingDoor And
            IsWindquest = True And
            (ComponentPart = "Dummy Handle" Or ComponentPart = "Lock Handle") Then
            AnswerString = "SP4"
        ElseIf CenterOpenMultiPoint = True And
            IsSlidingDoor And
            IsWindquest = True And
            UnitTypeDoorHardware = "Sash Only" Then
            AnswerString = "SP4-S"
        ElseIf CenterOpenMultiPoint = True And
            IsSlidingDoor And
            IsLatitude = True And
            layoutPanelWidth = 4 And (
            UnitTypeDoorHardware = "Complete Unit" Or
            UnitTypeDoorHardware = "Mull Kit" Or
            (UnitTypeDoorHardware = "Sash Only" And SubUnitTypeDoorHardware = "All")) Then
            AnswerString = "SP3"
        ElseIf CenterOpenMultiPoint = True And
           IsSlidingDoor And
           IsLatitude = True And
           layoutPanelWidth = 4 And
           (ComponentPart = "Dummy Handle" Or ComponentPart = "Lock Handle") Then
            AnswerString = "SP3"
        ElseIf CenterOpenMultiPoint = True And
            IsSlidingDoor And
            IsLatitude = True And
            layoutPanelWidth = 4 And
            UnitTypeDoorHardware = "Sash Only" Then
            AnswerString = "SP3-S"
        ElseIf IsClassic = True And IsSlidingDoor And DoorHingingManualLine = False And IsImpact = True Then
            AnswerString = "SP6"
        ElseIf IsFoldingDoor And (IsSingleManual Or IsDoubleManual) Then
            ' A manual folding unit takes FD2 when it is frame-only, astragal-only or the
            ' right-hinged pocket sash. Any other manual folding unit, including a left-hinged
            ' pocket sash, takes FD1.
            If UnitTypeDoorHardware = "Frame Only" Or UnitTypeDoorHardware = "Astragal Only" Or RightHingedPocketDoor Then
                AnswerString = "FD2"
            Else
                AnswerString = "FD1"
            End If
            ' The impact suffix is appended to the folding key. For example, FD1 becomes FD1-IP.
            If SashStyle.Contains("High Performance") Or SashStyle.Contains("Impact") Then
                AnswerString += "-IP"
            End If
        ElseIf IsMultiSlide And RightHingedMultiSlideDoor Then
            ' MS3 is tested first, so whenever RightHingedMultiSlideDoor is set the unit takes
            ' MS3, whatever its unit type. Frame-only and astragal-only units take MS2. A
            ' left-hinged sash and every other multi-slide unit take MS1 unless it is a corner
            ' section.
            AnswerString = "MS3"
        ElseIf IsMultiSlide And (UnitTypeDoorHardware = "Frame Only" Or UnitTypeDoorHardware = "Astragal Only") Then
            AnswerString = "MS2"
        ElseIf IsMultiSlide Then
            ' A corner multi-slide section gets the key "NO", so only answers marked for that key
            ' in table 132 stay visible.
            If Not IsCornerSection Then
                AnswerString = "MS1"
            Else
                AnswerString = "NO"
            End If
        ElseIf IsCompPart = True And ComponentPart = "Handleset" And CenterOpenMultiPoint = True Then
            ' COMP-LAT1 needs the exact name "Handleset" on a center-open unit. A Classic
            ' handleset takes COMP-GA3 before the dummy test is reached, so a Classic dummy
            ' handleset gets COMP-GA3 rather than COMP-GA5. Mortise latches share COMP-GA3.
            AnswerString = "COMP-LAT1"
        ElseIf (IsCompPart = True And ComponentPart.Contains("Handleset") = True And CenterOpenMultiPoint = False And IsClassic = False) And ComponentPart.Contains("Dummy") = False Then
            AnswerString = "COMP-GA2"
        ElseIf (IsCompPart = True And ComponentPart.Contains("Handleset") = True And IsClassic = True) Then
            AnswerString = "COMP-GA3"
        ElseIf (IsCompPart = True And ComponentPart.Contains("Handleset") = True And ComponentPart.Contains("Dummy") = True) Then
            AnswerString = "COMP-GA5"
        ElseIf (IsCompPart = True And ComponentPart.Contains("Mortise Latch") = True) Then
            AnswerString = "COMP-GA3"
        ElseIf (IsCompPart = True And ComponentPart = "Multi Point Center Gear") Then
            AnswerString = "COMP-GA4"
        End If
        ' A venting sidelite replaces whatever key the chain chose. Operations other than Inswing
        ' or Outswing leave the chain's key in place.
        If VentingSidelite Then
            ' For example, a venting sidelite with Operation "Inswing" that matched XD1 above ends
            ' with XD8. The single-sash role step below can still replace that key.
            If OperationDoorHardware = "Inswing" Then
                AnswerString = "XD8"
            ElseIf OperationDoorHardware = "Outswing" Then
                AnswerString = "XD7"
            End If
        End If
        ' IsGroupRules is computed from the key the chain and the venting step produced, before
        ' the single-sash step runs. A door keyed MPT at this point never sets it, even if the
        ' single-sash step later changes the key.
        IsGroupRules = False

        ' The stile size limits are not applied to the MPT key or to performance options
        ' containing "Impact Missile", "Hurricane Zone" or "High Performance".
        If AnswerString <> "MPT" AndAlso Not SashStyle.Contains("Impact Missile") AndAlso Not SashStyle.Contains("Hurricane Zone") AndAlso Not SashStyle.Contains("High Performance") Then
            ' Either CC_CheckLockingStileInfo result being True is enough to set the flag.
            If CC_CheckLockingStileInfo(SourceWindow, "UnderMPTMinimum") Or CC_CheckLockingStileInfo(SourceWindow, "OverMPTMaximum") Then
                IsGroupRules = True
            End If
        End If
        Dim MultiSlideLockSide As Boolean
        MultiSlideLockSide = False
        ' The multi-slide lock stile check affects only the single-point answers at 446.
        If IsMultiSlide AndAlso IsMultiSlideLockStileUnder4n9(SourceWindow) Then
            MultiSlideLockSide = True
        End If
        ' ActiveInactive is read again well after this block. The sliding single-sash branch may
        ' overwrite it with a table 287 or 288 result, and the VistaLuxe French-hinged checks read
        ' whatever value it holds last. When no lookup runs it stays empty, and only the other
        ' conditions in those checks apply.
        ActiveInactive = ""

        ' This applies to a single exterior sash that is not factory-installed into another line,
        ' with "No" or an empty answer counting as not installed. Here the key becomes one based
        ' on whether that sash is active, inactive or stationary. Any other lookup result, or an
        ' empty one, keeps the key from the chain.
        If (IsExteriorDoor And CenterOpenMultiPoint = False And Is4500 = False And IsVivante = False And
            UnitTypeDoorHardware = "Sash Only" And (SubUnitTypeDoorHardware <> "All") And
            (ManufacturingLine = "No" Or ManufacturingLine = "")) Then
            ' IsOneWide decides where the role comes from: a table lookup for a door more than one
            ' sash wide, or a hinging test for a one-wide door.
            If IsOneWide = False Then
                ' The active/inactive role comes from attribute table 287, keyed on hinging, sub
                ' unit and operation.
                ActiveInactive = PK_LookupAttribute(SourceWindow, "287", HingingDoorHardware, SubUnitTypeDoorHardware, OperationDoorHardware)
            Else
                ' A one-wide door has only the hinged sash, so L or R hinging counts as Active.
                ' Any other hinging leaves ActiveInactive empty.
                If HingingDoorHardware = "L" Or HingingDoorHardware = "R" Then
                    ActiveInactive = "Active"
                End If
            End If
            ' The FSC checks come first, so an FSC door gets the MPT keys instead of the XD keys
            ' for the same role.
            If FSCExteriorDoor = True AndAlso ActiveInactive = "Inactive" Then
                ' For example, an FSC inactive sash takes MPTSI and a non-FSC active one takes
                ' XDSA. A stationary sash of either kind takes XDSS, because that last test has no
                ' FSC condition.
                AnswerString = "MPTSI"
            ElseIf FSCExteriorDoor = True AndAlso ActiveInactive = "Active" Then
                AnswerString = "MPTSA"
            ElseIf ActiveInactive = "Inactive" Then
                AnswerString = "XDSI"
            ElseIf ActiveInactive = "Active" Then
                AnswerString = "XDSA"
            ElseIf ActiveInactive = "Stationary" AndAlso (Not IsOneWide) AndAlso Not IsAllStat Then
                AnswerString = "XDSS"
            End If
        End If
        FilterAnswerName = ""

        ' An empty key skips HideAllAnswers, which leaves the answer list as it stands instead of
        ' emptying it.
        If Not AnswerString = "" Then
            ' The filter runs even when the question was hidden by the HingedDoor rules, so its
            ' answers are still narrowed for that case.
            If Not DoorHardware Is Nothing Then
                ' Everything is hidden first, and then only answers marked "True" in table 132 for
                ' this key and backend name are shown again. An answer missing from the table
                ' therefore stays hidden.
                DoorHardware.HideAllAnswers()
                For Each aAnswer In DoorHardware.Answers
                    ' The table is queried with the chosen key, the answer's BackendName and "-"
                    ' in the last slot. The same backend name can therefore be allowed under one
                    ' key and refused under another.
                    FilterAnswerName = PK_LookupAttribute(SourceWindow, "132", AnswerString, aAnswer.BackendName, "-")
                    If FilterAnswerName = "True" Then
                        ' When the locking stile is outside the MPT limits, Multi-Point answers
                        ' stay hidden even if the table allows them.
                        If IsGroupRules = True And aAnswer.BackendName.Contains("Multi-Point") Then Continue For
                        ' A multi-slide lock stile under the limit checked at 410 keeps every
                        ' Single Point answer hidden.
                        If (MultiSlideLockSide = True) And aAnswer.BackendName.Contains("Single Point") Then Continue For
                        ' The two skip rules only block reveals. They never hide an answer that is
                        ' already visible, because every answer was hidden just before the loop.
                        aAnswer.Visible = True
                    End If
                Next
            End If
        End If

        MasterUnitWidth = 0
        MasterUnitHeight = 0
        ' Only the last panel sub-unit's size survives the loop. With no panel sub-units, both
        ' values stay 0, so the height tests against 120 and the 79 to 96 range fail.
        For Each SubUnit In SourceWindow.SubUnits.GetByType(SubUnitTypes.Panels)
            ' Each pass overwrites the previous size. For example, with panel heights 80 then 100,
            ' MasterUnitHeight ends at 100, and the 79 to 96 electronic range later fails even
            ' though the first panel is inside it.
            MasterUnitWidth = SubUnit.Width
            MasterUnitHeight = SubUnit.Height
        Next
        ' The hides and reveals in this block act on the result of the table filter. They refine
        ' it rather than replace it, except where HideAllAnswers is called.
        If DoorHardware IsNot Nothing Then
            ' This test is the exact negation of the one at 468, so every center-open exterior
            ' sash-only unit takes one of the two branches. The four sub unit and hinging pairs
            ' lose the Multi-Point preps, and all other pairs lose "Prep for Dummy".
            If (CenterOpenMultiPoint And IsExteriorDoor And UnitTypeDoorHardware = "Sash Only" And
                Not ((SubUnitTypeDoorHardware = "Right" And HingingDoorHardware = "ASL") Or
                (SubUnitTypeDoorHardware = "Left" And HingingDoorHardware = "ASR") Or
                (SubUnitTypeDoorHardware = "Left" And HingingDoorHardware = "SAR") Or
                (SubUnitTypeDoorHardware = "Right" And HingingDoorHardware = "SAL"))) Then
                ' Because this is an ElseIf chain, a sash taken by either center-open branch never
                ' reaches the sliding-sash lookup or the height rule below.
                If Not DoorHardware.Answers("Prep for Dummy") Is Nothing Then
                    DoorHardware.Answers("Prep for Dummy").Visible = False
                End If
            ElseIf (CenterOpenMultiPoint And IsExteriorDoor And UnitTypeDoorHardware = "Sash Only" And
                   ((SubUnitTypeDoorHardware = "Right" And HingingDoorHardware = "ASL") Or
                   (SubUnitTypeDoorHardware = "Left" And HingingDoorHardware = "ASR") Or
                   (SubUnitTypeDoorHardware = "Left" And HingingDoorHardware = "SAR") Or
                   (SubUnitTypeDoorHardware = "Right" And HingingDoorHardware = "SAL"))) Then
                ' Only the two Multi-Point preps are hidden for these pairs. "Prep for Dummy" and
                ' any multi-point lock the table allowed stay as they were.
                If Not DoorHardware.Answers("Multi-Point Prep") Is Nothing Then
                    DoorHardware.Answers("Multi-Point Prep").Visible = False
                End If
                If Not DoorHardware.Answers("Multi-Point Prep Apply Guts") Is Nothing Then
                    DoorHardware.Answers("Multi-Point Prep Apply Guts").Visible = False
                End If
            ElseIf (IsSlidingDoor And (UnitTypeDoorHardware = "Sash Only" And (SubUnitTypeDoorHardware <> "All"))) Then
                ' For a single sliding sash, table 288 decides whether it is the active one.
                ' Anything other than "Active", including an empty result, hides the whole
                ' question.
                ActiveInactive = PK_LookupAttribute(SourceWindow, "288", HingingDoorHardware, SubUnitTypeDoorHardware, "-")
                If ActiveInactive <> "Active" Then
                    DoorHardware.Visible = False
                End If
            ElseIf (CenterOpenMultiPoint = False And IsExteriorDoor And MasterUnitHeight > 120) Then
                ' This rule is reached only when none of the branches before it matched. For
                ' example, a last panel height of 121 hides the three flush bolt answers, while
                ' exactly 120 keeps them.
                If Not DoorHardware.Answers("Multi-Point Lock w/ 2 Point Flush Bolt") Is Nothing Then
                    DoorHardware.Answers("Multi-Point Lock w/ 2 Point Flush Bolt").Visible = False
                End If
                If Not DoorHardware.Answers("Single Point Lock w/ 2 Point Flush Bolt") Is Nothing Then
                    DoorHardware.Answers("Single Point Lock w/ 2 Point Flush Bolt").Visible = False
                End If
                If Not DoorHardware.Answers("No Lock - Bore Options w/ 2 Point Flush Bolt") Is Nothing Then
                    DoorHardware.Answers("No Lock - Bore Options w/ 2 Point Flush Bolt").Visible = False
                End If
            End If
            ' From here the steps are separate If blocks rather than one chain, so one unit can
            ' pass through several of them in turn.
            If (CenterOpenMultiPoint = False And IsSlidingDoor And IsCompPart = True) Then
                ' This is a substring test, so keys such as SP1, SP1-S, SP6 and FSCSP1 all match.
                If AnswerString.Contains("SP") = True Then
                    If Not DoorHardware.Answers("Multi-Point Prep") Is Nothing Then
                        DoorHardware.Answers("Multi-Point Prep").Visible = False
                    End If
                    If Not DoorHardware.Answers("Single Point Prep") Is Nothing Then
                        DoorHardware.Answers("Single Point Prep").Visible = False
                    End If
                    If Not DoorHardware.Answers("No Lock - No Prep") Is Nothing Then
                        DoorHardware.Answers("No Lock - No Prep").Visible = False
                    End If
                    If Not DoorHardware.Answers("No Lock - Custom Prep") Is Nothing Then
                        DoorHardware.Answers("No Lock - Custom Prep").Visible = False
                    End If
                End If
            End If
            If (CenterOpenMultiPoint = False And IsFoldingDoor And IsCompPart = True) Then
                ' A folding component part loses these two No Lock answers whatever key it was
                ' given.
                If Not DoorHardware.Answers("No Lock - No Prep") Is Nothing Then
                    DoorHardware.Answers("No Lock - No Prep").Visible = False
                End If
                If Not DoorHardware.Answers("No Lock - Display Bore Options") Is Nothing Then
                    DoorHardware.Answers("No Lock - Display Bore Options").Visible = False
                End If
            End If
            If (CenterOpenMultiPoint = False And IsExteriorDoor And IsFrenchHinged = False And UnitTypeDoorHardware = "Astragal Only") Then
                ' Hiding the question here neither returns nor touches the answers, so every later
                ' reveal still runs for this unit.
                DoorHardware.Visible = False
            End If
            If Is4500 Then
                ' Both nested tests are needed: only 4500 exterior doors whose SashStyle contains
                ' "Impact" or "Hurricane Zone" lose the thumb latch answer.
                If IsExteriorDoor Then
                    If SashStyle.Contains("Impact") Or SashStyle.Contains("Hurricane Zone") Then
                        If Not DoorHardware.Answers("Standard w/ Thumb Latch") Is Nothing Then
                            DoorHardware.Answers("Standard w/ Thumb Latch").Visible = False
                        End If
                    End If
                End If
            End If
            If (IsTeutonicEntranceDoor = True) Then
                ' Only frame-only or sash-only entrance doors lose this prep answer. Complete
                ' units keep it at this step if the table allowed it.
                If (UnitTypeDoorHardware = "Frame Only" Or UnitTypeDoorHardware = "Sash Only") Then
                    If Not DoorHardware.Answers("None - Prep for Von Duprin Hardware") Is Nothing Then
                        DoorHardware.Answers("None - Prep for Von Duprin Hardware").Visible = False
                    End If
                End If
            End If
            If (Under338Stile = True) Then
                ' The commercial reset just below runs later and shows this answer again, so a
                ' commercial door with Under338Stile still offers it.
                If Not DoorHardware.Answers("No Lock - Display Bore Options") Is Nothing Then
                    DoorHardware.Answers("No Lock - Display Bore Options").Visible = False
                End If
            End If
            ' This resets the list to the three No Lock answers and discards every reveal made
            ' above. Steps further down can still show more answers.
            If IsCommercialDoor Then
                DoorHardware.Answers.HideAllAnswers()
                If Not DoorHardware.Answers("No Lock - No Prep") Is Nothing Then
                    DoorHardware.Answers("No Lock - No Prep").Visible = True
                End If
                If Not DoorHardware.Answers("No Lock - Custom Prep") Is Nothing Then
                    DoorHardware.Answers("No Lock - Custom Prep").Visible = True
                End If
                If Not DoorHardware.Answers("No Lock - Display Bore Options") Is Nothing Then
                    DoorHardware.Answers("No Lock - Display Bore Options").Visible = True
                End If
            End If
            'RFA-1780
            If IsExteriorDoor And IsCommercialDoor = False And FSCExteriorDoor = False And IsClassic = False And IsVivante = False _
            And layoutPanelWidth = 1 _
            And SashMaterial <> "Fiberglass" And Under338Stile = False _
            And (MasterUnitHeight >= 79 And MasterUnitHeight <= 96) _
            And IsImpact = False Then
                ' These electronic answers are shown whatever table 132 said, because this step
                ' runs after the filter. For example, take a non-commercial, non-impact exterior
                ' door with layoutPanelWidth 1 and a last panel height of 88 that meets the other
                ' tests. As a Complete Unit it gets both the lock and the prep. As a Sash Only not
                ' installed into another line it gets only the two prep answers.
                If UnitTypeDoorHardware = "Complete Unit" Or UnitTypeDoorHardware = "Mull Kit" Then
                    If DoorHardware.Answers("Electronic Multi-Point Lock") IsNot Nothing Then DoorHardware.Answers("Electronic Multi-Point Lock").Visible = True
                    If DoorHardware.Answers("Electronic Multi-Point Prep") IsNot Nothing Then DoorHardware.Answers("Electronic Multi-Point Prep").Visible = True
                ElseIf UnitTypeDoorHardware = "Sash Only" And ManufacturingLine = "Yes" Then
                    If DoorHardware.Answers("Electronic Multi-Point Lock") IsNot Nothing Then DoorHardware.Answers("Electronic Multi-Point Lock").Visible = True
                    If DoorHardware.Answers("Electronic Multi-Point Prep") IsNot Nothing Then DoorHardware.Answers("Electronic Multi-Point Prep").Visible = True
                ElseIf UnitTypeDoorHardware = "Sash Only" Then
                    If DoorHardware.Answers("Electronic Multi-Point Prep") IsNot Nothing Then DoorHardware.Answers("Electronic Multi-Point Prep").Visible = True
                    If DoorHardware.Answers("Electronic Multi-Point Prep Apply Guts") IsNot Nothing Then DoorHardware.Answers("Electronic Multi-Point Prep Apply Guts").Visible = True
                ElseIf UnitTypeDoorHardware = "Frame Only" Then
                    If DoorHardware.Answers("Electronic Multi-Point Prep") IsNot Nothing Then DoorHardware.Answers("Electronic Multi-Point Prep").Visible = True
                    If DoorHardware.Answers("Electronic Multi-Point Prep Apply Strikes") IsNot Nothing Then DoorHardware.Answers("Electronic Multi-Point Prep Apply Strikes").Visible = True
                End If
            End If
            'RFA-1780 - End
            If IsVistaLuxe And IsFrenchHinged Then
                ' VB gives AndAlso higher precedence than Or. The sash-only clause therefore
                ' groups as Sash Only AndAlso (Inactive, sub unit All, or installed into another
                ' line), while Complete Unit and Mull Kit pass on their own.
                If (UnitTypeDoorHardware = "Complete Unit" Or
                    UnitTypeDoorHardware = "Mull Kit" Or
                    (UnitTypeDoorHardware = "Sash Only") AndAlso (
                    ActiveInactive = "Inactive" Or
                    SubUnitTypeDoorHardware = "All" Or
                    (SubUnitTypeDoorHardware <> "All" And ManufacturingLine = "Yes")
                    )) Then

                    ' These names go to ValidateInternalAnswers at the end. Adding them here does
                    ' not change their visibility.
                    StrArray.Add("Single Point Lock")
                    StrArray.Add("Single Point Lock w/ Dummy Set")
                    StrArray.Add("Single Point Prep")
                    StrArray.Add("Single Point Prep Apply Guts")

                    DoorHardware.Answers.SetVisible(False, "No Lock - No Prep")
                    DoorHardware.Answers.SetVisible(False, "No Lock - Display Bore Options")
                End If
            End If

            If IsVistaLuxe = True AndAlso IsSlidingDoor Then

                ' For VistaLuxe sliding doors, names are only collected here and visibility is not
                ' changed. A sash-only unit adds two sash answers at the end of the list.
                StrArray.Add("Multi-Point Lock w/o Keyed Cylinder")
                StrArray.Add("Multi-Point Lock w/ Keyed Cylinder")
                StrArray.Add("Multi-Point Prep")

                StrArray.Add("#404 Multi-Point Lock w/o Keyed Cylinder")
                StrArray.Add("#404 Multi-Point Lock w/o Keyed Cylinder")
                StrArray.Add("#404 Multi-Point Lock w/ Keyed Cylinder")
                StrArray.Add("#404 Multi-Point Prep")
                StrArray.Add("#404 Multi-Point Lock w/ Guts Only")

                StrArray.Add("Single Point Lock w/o Keyed Cylinder")
                StrArray.Add("Single Point Lock w/ Keyed Cylinder")

                If UnitTypeDoorHardware = "Sash Only" Then
                    StrArray.Add("Single Point Prep")
                    StrArray.Add("Single Point Lock w/ Guts Only")
                End If

                StrArray.Add("Allure Single Point Lock w/o Keyed Cylinder")

            End If

            ' Undecided is shown again after all the hiding above, so a sliding sash-only or
            ' frame-only unit, other than FSC, can always stay unresolved.
            If (IsSlidingDoor) AndAlso (UnitTypeDoorHardware = "Sash Only" OrElse UnitTypeDoorHardware = "Frame Only") AndAlso Not FSCSlidingDoor Then
                'Allure Door with undecided of Hardware option
                'Bug 141203
                If Not DoorHardware.Answers("Undecided") Is Nothing Then DoorHardware.Answers("Undecided").Visible = True
            End If
        End If

        ' The historical checks run after all other filtering, so their hides and reveals override
        ' the ones above.
        If ProductLineDoorHardware = "Historical" Then

            ' With no month or year answered, these defaults stand in as month 99 and year 9999.
            ' Year 9999 is later than every cut-off below, so an undated historical unit is
            ' treated as produced after all of them. For example, a Classic unit falls into the
            ' "Only Basic Models" branch, and a non-Classic unit sets MultiPointAcceptableDate.
            Dim iFilterMonth As Single = 99
            Dim iFilterYear As Single = 9999

            ' Each question is checked on its own. A missing or unanswered one leaves its default,
            ' so a unit with a year but no month is compared with month 99. For example, year 2003
            ' with no month matches neither early-2003 case in the routine checks, nor the
            ' Viewport display range.
            Dim qMonth As Question = SourceWindow.QuestionGroups("Unit").Questions("Month Produced")
            Dim qYear As Question = SourceWindow.QuestionGroups("Unit").Questions("Year Produced")
            If qMonth IsNot Nothing AndAlso qMonth.CurrentAnswer IsNot Nothing Then iFilterMonth = qMonth.CurrentAnswer.FloatValue
            If qYear IsNot Nothing AndAlso qYear.CurrentAnswer IsNot Nothing Then iFilterYear = qYear.CurrentAnswer.FloatValue


            'Handle Routine Checks
            '############################
            If (IsSlidingDoor) _
                AndAlso Not FSCSlidingDoor _
                AndAlso Not CenterOpenMultiPoint _
                AndAlso ((UnitTypeDoorHardware = "Sash Only") OrElse (UnitTypeDoorHardware = "Frame Only") OrElse (IsCompPart AndAlso (ComponentPart.Contains("Handleset") OrElse ComponentPart = "Mortise Latch"))) _
                AndAlso (VintageDoorHardware = "Pre-#306" OrElse VintageDoorHardware = "#306") Then

                ' This covers production before February 2003: any year before 2003, or January
                ' 2003 itself. For example, 12/2002 and 1/2003 enter here. 2/2003 goes to the next
                ' branch, and 3/2003 matches neither.
                If iFilterYear < 2003 OrElse (iFilterYear = 2003 AndAlso iFilterMonth = 1) Then

                    ' The outer test admits only sash-only units, frame-only units or component
                    ' parts. This first branch therefore handles non-component sash-only units,
                    ' the next one frame-only units, and the last one component parts that are not
                    ' frame-only.
                    If Not IsCompPart AndAlso UnitTypeDoorHardware <> "Frame Only" Then
                        'Only Allow C Handle Option
                        If Not DoorHardware.Answers("Single Point Prep") Is Nothing Then DoorHardware.Answers("Single Point Prep").Visible = False
                        If Not DoorHardware.Answers("Single Point Lock w/ Guts Only") Is Nothing Then DoorHardware.Answers("Single Point Lock w/ Guts Only").Visible = False
                        If Not DoorHardware.Answers("Single Point Lock w/o Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Single Point Lock w/o Keyed Cylinder").Visible = False
                        If Not DoorHardware.Answers("Single Point Lock w/ Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Single Point Lock w/ Keyed Cylinder").Visible = False
                        ' The C Handle answers are revealed even if table 132 hid them, because
                        ' these historical reveals run after the filter.
                        If Not DoorHardware.Answers("C Handle Single Point Prep") Is Nothing Then DoorHardware.Answers("C Handle Single Point Prep").Visible = True
                        If Not DoorHardware.Answers("C Handle Single Point Lock w/ Guts Only") Is Nothing Then DoorHardware.Answers("C Handle Single Point Lock w/ Guts Only").Visible = True

                    ElseIf UnitTypeDoorHardware = "Frame Only" Then

                        'Only Allow C Handle Prep Option 
                        If Not DoorHardware.Answers("Single Point Prep") Is Nothing Then DoorHardware.Answers("Single Point Prep").Visible = False
                        If Not DoorHardware.Answers("Single Point Lock w/ Guts Only") Is Nothing Then DoorHardware.Answers("Single Point Lock w/ Guts Only").Visible = False
                        If Not DoorHardware.Answers("Single Point Lock w/o Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Single Point Lock w/o Keyed Cylinder").Visible = False
                        If Not DoorHardware.Answers("Single Point Lock w/ Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Single Point Lock w/ Keyed Cylinder").Visible = False
                        If Not DoorHardware.Answers("C Handle Single Point Prep") Is Nothing Then DoorHardware.Answers("C Handle Single Point Prep").Visible = True
                        If Not DoorHardware.Answers("C Handle Single Point Lock") Is Nothing Then DoorHardware.Answers("C Handle Single Point Lock").Visible = True

                    Else

                        ' For component parts other than a mortise latch, the standard single
                        ' point locks give way to the C Handle lock.
                        If ComponentPart <> "Mortise Latch" Then
                            If Not DoorHardware.Answers("Single Point Lock w/o Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Single Point Lock w/o Keyed Cylinder").Visible = False
                            If Not DoorHardware.Answers("Single Point Lock w/ Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Single Point Lock w/ Keyed Cylinder").Visible = False
                            If Not DoorHardware.Answers("Single Point Lock") Is Nothing Then DoorHardware.Answers("Single Point Lock").Visible = False
                            If Not DoorHardware.Answers("C Handle Single Point Lock") Is Nothing Then DoorHardware.Answers("C Handle Single Point Lock").Visible = True

                        Else
                            ' A mortise latch component part ends with only the C Handle Single
                            ' Point Lock visible.
                            DoorHardware.HideAllAnswers()
                            If Not DoorHardware.Answers("C Handle Single Point Lock") Is Nothing Then DoorHardware.Answers("C Handle Single Point Lock").Visible = True
                        End If
                    End If

                ElseIf iFilterMonth = 2 AndAlso iFilterYear = 2003 Then 'allows C Handle Only

                    ' In February 2003 nothing is hidden. The C Handle answers, including the dual
                    ' point ones, are added to whatever is already visible.
                    If Not IsCompPart Then
                        If Not DoorHardware.Answers("C Handle Single Point Prep") Is Nothing Then DoorHardware.Answers("C Handle Single Point Prep").Visible = True
                        If Not DoorHardware.Answers("C Handle Single Point Lock w/ Guts Only") Is Nothing Then DoorHardware.Answers("C Handle Single Point Lock w/ Guts Only").Visible = True
                        If Not DoorHardware.Answers("C Handle Dual Point Prep") Is Nothing Then DoorHardware.Answers("C Handle Dual Point Prep").Visible = True
                    Else
                        If Not DoorHardware.Answers("C Handle Single Point Lock") Is Nothing Then DoorHardware.Answers("C Handle Single Point Lock").Visible = True
                        If Not DoorHardware.Answers("C Handle Dual Point Lock") Is Nothing Then DoorHardware.Answers("C Handle Dual Point Lock").Visible = True
                    End If

                End If
            End If

            'Multi-Point
            '#######################
            If (IsSlidingDoor) _
                AndAlso Not FSCSlidingDoor _
                AndAlso Not CenterOpenMultiPoint _
                AndAlso ((UnitTypeDoorHardware = "Sash Only") OrElse (UnitTypeDoorHardware = "Frame Only")) _
                OrElse IsCompPart AndAlso (ComponentPart.Contains("Handleset") OrElse (ComponentPart = "Multi Point Center Gear") OrElse (ComponentPart = "Multi Point Strike") OrElse ComponentPart = "Mortise Latch") Then

                ' The outer test groups as (sliding, not FSC, not center-open, sash or frame)
                ' OrElse (a component part with one of the listed names), because AndAlso binds
                ' tighter than OrElse. A listed component part therefore enters even when it is
                ' not a sliding door or is center-open.
                If IsClassic Then

                    ' For Classic units, February 2007 onward gets the Basic answers; an undated
                    ' unit at year 9999 also lands here. February 2003 to January 2007 gets the
                    ' second named set, and anything earlier is left alone. For example, 1/2007
                    ' takes the second set and 2/2007 the Basic one.
                    If iFilterYear > 2007 OrElse (iFilterYear = 2007 AndAlso iFilterMonth >= 2) Then
                        'Only Basic Models
                        If UnitTypeDoorHardware = "Frame Only" Then
                            If Not DoorHardware.Answers("Single Point Lock") Is Nothing Then DoorHardware.Answers("Single Point Lock").Visible = False
                            If Not DoorHardware.Answers("Single Point Prep") Is Nothing Then DoorHardware.Answers("Single Point Prep").Visible = False
                            If Not DoorHardware.Answers("Single Point Basic Lock") Is Nothing Then DoorHardware.Answers("Single Point Basic Lock").Visible = True
                            If Not DoorHardware.Answers("Single Point Basic Prep") Is Nothing Then DoorHardware.Answers("Single Point Basic Prep").Visible = True

                        ElseIf UnitTypeDoorHardware = "Sash Only" Then
                            If Not DoorHardware.Answers("Single Point Prep") Is Nothing Then DoorHardware.Answers("Single Point Prep").Visible = False
                            If Not DoorHardware.Answers("Single Point Lock w/ Guts Only") Is Nothing Then DoorHardware.Answers("Single Point Lock w/ Guts Only").Visible = False
                            If Not DoorHardware.Answers("Single Point Basic Prep") Is Nothing Then DoorHardware.Answers("Single Point Basic Prep").Visible = True
                            If Not DoorHardware.Answers("Single Point Basic Lock w/ Guts Only") Is Nothing Then DoorHardware.Answers("Single Point Basic Lock w/ Guts Only").Visible = True

                        ElseIf ComponentPart = "Handleset" OrElse ComponentPart = "Multi Point Center Gear" OrElse ComponentPart = "Multi Point Strike" Then
                            ' Within each date case the Frame Only and Sash Only tests come first,
                            ' so a component part is sorted by its name only when its unit type is
                            ' neither.
                            If Not DoorHardware.Answers("Single Point Lock") Is Nothing Then DoorHardware.Answers("Single Point Lock").Visible = False
                            If Not DoorHardware.Answers("Single Point Basic Lock") Is Nothing Then DoorHardware.Answers("Single Point Basic Lock").Visible = True

                        ElseIf ComponentPart = "Mortise Latch" Then
                            ' A Classic mortise latch ends with only the Basic lock visible.
                            DoorHardware.HideAllAnswers()
                            If Not DoorHardware.Answers("Single Point Basic Lock") Is Nothing Then DoorHardware.Answers("Single Point Basic Lock").Visible = True
                        End If
                    ElseIf Not (iFilterYear < 2003 OrElse (iFilterYear = 2003 AndAlso iFilterMonth = 1)) Then
                        'Only Ashland Models
                        If UnitTypeDoorHardware = "Frame Only" Then
                            ' This set follows the Basic one: the frame, sash and handleset cases
                            ' swap the standard single point answers for the named set, and a
                            ' mortise latch keeps only that set's lock.
                            If Not DoorHardware.Answers("Single Point Lock") Is Nothing Then DoorHardware.Answers("Single Point Lock").Visible = False
                            If Not DoorHardware.Answers("Single Point Prep") Is Nothing Then DoorHardware.Answers("Single Point Prep").Visible = False
                            If Not DoorHardware.Answers("Single Point Ashland Lock") Is Nothing Then DoorHardware.Answers("Single Point Ashland Lock").Visible = True
                            If Not DoorHardware.Answers("Single Point Ashland Prep") Is Nothing Then DoorHardware.Answers("Single Point Ashland Prep").Visible = True

                        ElseIf UnitTypeDoorHardware = "Sash Only" Then
                            If Not DoorHardware.Answers("Single Point Prep") Is Nothing Then DoorHardware.Answers("Single Point Prep").Visible = False
                            If Not DoorHardware.Answers("Single Point Lock w/ Guts Only") Is Nothing Then DoorHardware.Answers("Single Point Lock w/ Guts Only").Visible = False
                            If Not DoorHardware.Answers("Single Point Ashland Prep") Is Nothing Then DoorHardware.Answers("Single Point Ashland Prep").Visible = True
                            If Not DoorHardware.Answers("Single Point Ashland Lock w/ Guts Only") Is Nothing Then DoorHardware.Answers("Single Point Ashland Lock w/ Guts Only").Visible = True

                        ElseIf ComponentPart = "Handleset" Then
                            If Not DoorHardware.Answers("Single Point Lock") Is Nothing Then DoorHardware.Answers("Single Point Lock").Visible = False
                            If Not DoorHardware.Answers("Single Point Ashland Lock") Is Nothing Then DoorHardware.Answers("Single Point Ashland Lock").Visible = True

                        ElseIf ComponentPart = "Mortise Latch" Then
                            DoorHardware.HideAllAnswers()
                            If Not DoorHardware.Answers("Single Point Ashland Lock") Is Nothing Then DoorHardware.Answers("Single Point Ashland Lock").Visible = True
                        End If
                    End If
                End If

                'Standard Multi-Point Acceptable Date Range
                '########################
                If (IsSlidingDoor) _
                    AndAlso Not FSCSlidingDoor _
                    AndAlso Not CenterOpenMultiPoint _
                    AndAlso Not Is4500 _
                    AndAlso ((UnitTypeDoorHardware = "Sash Only") OrElse (UnitTypeDoorHardware = "Frame Only")) _
                    OrElse IsCompPart AndAlso (ComponentPart.Contains("Handleset") OrElse (ComponentPart = "Multi Point Center Gear") OrElse (ComponentPart = "Multi Point Strike")) Then

                    ' The same precedence applies here. The Is4500 exclusion sits only in the
                    ' sliding half, so a listed component part on a 4500 unit still enters.
                    Dim MultiPointAcceptableDate As Boolean = False
                    Dim MultiPointAcceptableDate2 As Boolean = False

                    ' This covers April 2004 onward. For example, 4/2004 and 1/2005 are true, and
                    ' 3/2004 is false.
                    If iFilterYear > 2004 OrElse (iFilterYear = 2004 AndAlso iFilterMonth >= 4) Then
                        MultiPointAcceptableDate = True
                    End If
                    ' Classic units keep the #404 multi-point range only up to February 2007
                    ' inclusive. For a Classic unit, 2/2007 keeps the flag, while 3/2007 or any
                    ' date before April 2004 clears it.
                    If (MultiPointAcceptableDate) AndAlso IsClassic AndAlso (iFilterYear < 2007 OrElse (iFilterYear = 2007 AndAlso iFilterMonth <= 2)) Then
                        MultiPointAcceptableDate = True
                    ElseIf IsClassic Then
                        MultiPointAcceptableDate = False
                    End If
                    ' This is the exact complement of the test at 763, so a non-Classic unit sets
                    ' exactly one of the two flags. A Classic unit before April 2004 sets only
                    ' this one.
                    If iFilterYear < 2004 OrElse (iFilterYear = 2004 AndAlso iFilterMonth < 4) Then
                        MultiPointAcceptableDate2 = True
                    End If
                    ' MultiPointAcceptableDate swaps the standard multi-point answers for the #404
                    ' ones, and MultiPointAcceptableDate2 swaps them for the Pre-#404 ones. For
                    ' example, a non-Classic sash-only unit from 6/2005 hides Multi-Point Prep and
                    ' shows #404 Multi-Point Prep. One from 6/2003 shows Pre-#404 Multi-Point Prep
                    ' instead.
                    If MultiPointAcceptableDate Then
                        If UnitTypeDoorHardware = "Frame Only" Then
                            If Not DoorHardware.Answers("Multi-Point Lock w/o Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Multi-Point Lock w/o Keyed Cylinder").Visible = False
                            If Not DoorHardware.Answers("Multi-Point Lock w/ Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Multi-Point Lock w/ Keyed Cylinder").Visible = False
                            If Not DoorHardware.Answers("Multi-Point Prep") Is Nothing Then DoorHardware.Answers("Multi-Point Prep").Visible = False
                            If Not DoorHardware.Answers("#404 Multi-Point Lock w/o Keyed Cylinder") Is Nothing Then DoorHardware.Answers("#404 Multi-Point Lock w/o Keyed Cylinder").Visible = True
                            If Not DoorHardware.Answers("#404 Multi-Point Lock w/ Keyed Cylinder") Is Nothing Then DoorHardware.Answers("#404 Multi-Point Lock w/ Keyed Cylinder").Visible = True
                            If Not DoorHardware.Answers("#404 Multi-Point Prep") Is Nothing Then DoorHardware.Answers("#404 Multi-Point Prep").Visible = True
                        ElseIf UnitTypeDoorHardware = "Sash Only" Then
                            If Not DoorHardware.Answers("Multi-Point Lock w/ Guts Only") Is Nothing Then DoorHardware.Answers("Multi-Point Lock w/ Guts Only").Visible = False
                            If Not DoorHardware.Answers("Multi-Point Prep") Is Nothing Then DoorHardware.Answers("Multi-Point Prep").Visible = False
                            If Not DoorHardware.Answers("#404 Multi-Point Lock w/ Guts Only") Is Nothing Then DoorHardware.Answers("#404 Multi-Point Lock w/ Guts Only").Visible = True
                            If Not DoorHardware.Answers("#404 Multi-Point Prep") Is Nothing Then DoorHardware.Answers("#404 Multi-Point Prep").Visible = True
                        ElseIf ComponentPart.Contains("Handleset") = True And ComponentPart.Contains("Dummy") = False Then
                            ' A handleset without "Dummy" swaps both the keyed and the unkeyed
                            ' lock, while a dummy handleset swaps only the unkeyed one.
                            If Not DoorHardware.Answers("Multi-Point Lock w/o Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Multi-Point Lock w/o Keyed Cylinder").Visible = False
                            If Not DoorHardware.Answers("Multi-Point Lock w/ Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Multi-Point Lock w/ Keyed Cylinder").Visible = False
                            If Not DoorHardware.Answers("#404 Multi-Point Lock w/o Keyed Cylinder") Is Nothing Then DoorHardware.Answers("#404 Multi-Point Lock w/o Keyed Cylinder").Visible = True
                            If Not DoorHardware.Answers("#404 Multi-Point Lock w/ Keyed Cylinder") Is Nothing Then DoorHardware.Answers("#404 Multi-Point Lock w/ Keyed Cylinder").Visible = True
                        ElseIf ComponentPart.Contains("Handleset") = True And ComponentPart.Contains("Dummy") = True Then
                            If Not DoorHardware.Answers("Multi-Point Lock w/o Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Multi-Point Lock w/o Keyed Cylinder").Visible = False
                            If Not DoorHardware.Answers("#404 Multi-Point Lock w/o Keyed Cylinder") Is Nothing Then DoorHardware.Answers("#404 Multi-Point Lock w/o Keyed Cylinder").Visible = True
                        ElseIf ComponentPart = "Multi Point Center Gear" OrElse ComponentPart = "Multi Point Strike" Then
                            ' Only the #404 multi-point locks remain visible for these component
                            ' parts.
                            DoorHardware.HideAllAnswers()
                            If Not DoorHardware.Answers("#404 Multi-Point Lock w/o Keyed Cylinder") Is Nothing Then DoorHardware.Answers("#404 Multi-Point Lock w/o Keyed Cylinder").Visible = True
                            If Not DoorHardware.Answers("#404 Multi-Point Lock w/ Keyed Cylinder") Is Nothing Then DoorHardware.Answers("#404 Multi-Point Lock w/ Keyed Cylinder").Visible = True
                        End If
                    End If 'End Multi-Point Acceptable Date
                    ' A Classic unit dated after February 2007 sets neither flag, so its
                    ' multi-point answers stay as the earlier steps left them. An undated Classic
                    ' unit is one example.
                    If MultiPointAcceptableDate2 Then
                        If UnitTypeDoorHardware = "Frame Only" Then
                            If Not DoorHardware.Answers("Multi-Point Lock w/o Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Multi-Point Lock w/o Keyed Cylinder").Visible = False
                            If Not DoorHardware.Answers("Multi-Point Lock w/ Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Multi-Point Lock w/ Keyed Cylinder").Visible = False
                            If Not DoorHardware.Answers("Multi-Point Prep") Is Nothing Then DoorHardware.Answers("Multi-Point Prep").Visible = False
                            If Not DoorHardware.Answers("Pre-#404 Multi-Point Lock w/o Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Pre-#404 Multi-Point Lock w/o Keyed Cylinder").Visible = True
                            If Not DoorHardware.Answers("Pre-#404 Multi-Point Prep") Is Nothing Then DoorHardware.Answers("Pre-#404 Multi-Point Prep").Visible = True
                        ElseIf UnitTypeDoorHardware = "Sash Only" Then
                            If Not DoorHardware.Answers("Multi-Point Lock w/ Guts Only") Is Nothing Then DoorHardware.Answers("Multi-Point Lock w/ Guts Only").Visible = False
                            If Not DoorHardware.Answers("Multi-Point Prep") Is Nothing Then DoorHardware.Answers("Multi-Point Prep").Visible = False
                            If Not DoorHardware.Answers("Pre-#404 Multi-Point Lock w/ Guts Only") Is Nothing Then DoorHardware.Answers("Pre-#404 Multi-Point Lock w/ Guts Only").Visible = True
                            If Not DoorHardware.Answers("Pre-#404 Multi-Point Prep") Is Nothing Then DoorHardware.Answers("Pre-#404 Multi-Point Prep").Visible = True
                        ElseIf ComponentPart.Contains("Handleset") = True And ComponentPart.Contains("Dummy") = False Then
                            If Not DoorHardware.Answers("Multi-Point Lock w/o Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Multi-Point Lock w/o Keyed Cylinder").Visible = False
                            If Not DoorHardware.Answers("Multi-Point Lock w/ Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Multi-Point Lock w/ Keyed Cylinder").Visible = False
                            If Not DoorHardware.Answers("Pre-#404 Multi-Point Lock w/o Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Pre-#404 Multi-Point Lock w/o Keyed Cylinder").Visible = True
                        ElseIf ComponentPart.Contains("Handleset") = True And ComponentPart.Contains("Dummy") = True Then
                            If Not DoorHardware.Answers("Multi-Point Lock w/o Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Multi-Point Lock w/o Keyed Cylinder").Visible = False
                            If Not DoorHardware.Answers("Pre-#404 Multi-Point Lock w/o Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Pre-#404 Multi-Point Lock w/o Keyed Cylinder").Visible = True
                        ElseIf ComponentPart = "Multi Point Center Gear" OrElse ComponentPart = "Multi Point Strike" Then
                            ' Only the pre-#404 lock without keyed cylinder remains visible for
                            ' these component parts.
                            DoorHardware.HideAllAnswers()
                            If Not DoorHardware.Answers("Pre-#404 Multi-Point Lock w/o Keyed Cylinder") Is Nothing Then DoorHardware.Answers("Pre-#404 Multi-Point Lock w/o Keyed Cylinder").Visible = True
                        End If
                    End If
                End If
            End If

            'Viewport Display
            '###########################
            If (IsSlidingDoor) AndAlso Not CenterOpenMultiPoint AndAlso
                ((UnitTypeDoorHardware = "Sash Only") OrElse (UnitTypeDoorHardware = "Frame Only") OrElse (UnitTypeDoorHardware = "Component Part Kit" AndAlso ComponentPart.Contains("Handleset"))) AndAlso
                (iFilterYear > 2000 AndAlso iFilterYear < 2003 OrElse (iFilterYear = 2000 AndAlso iFilterMonth >= 2) OrElse iFilterYear = 2003 AndAlso iFilterMonth <= 7) Then


                ' The date test covers February 2000 through July 2003, because AndAlso binds
                ' tighter than OrElse. So 5/2003 enters, while 8/2003, 1/2000 and an undated unit
                ' at 9999 do not. Unlike the blocks above, this one has no FSC test.
                If Not UnitTypeDoorHardware = "Component Part Kit" Then
                    If Not DoorHardware.Answers("C Handle Dual Point Prep") Is Nothing Then DoorHardware.Answers("C Handle Dual Point Prep").Visible = True
                ElseIf UnitTypeDoorHardware = "Component Part Kit" AndAlso Not DoorHardware.Answers("C Handle Dual Point Lock") Is Nothing Then
                    DoorHardware.Answers("C Handle Dual Point Lock").Visible = True
                End If
            End If

            'Viewport Component Part
            '###########################
            If (ModelDoorHardware = "Viewport") Then
                ' Viewport overrides every historical rule above. Only the two answers below are
                ' shown again.
                DoorHardware.HideAllAnswers()
                'Only Single Point Prep (Backend Answer)
                If Not DoorHardware.Answers("Single Point Prep") Is Nothing Then DoorHardware.Answers("Single Point Prep").Visible = True
                ' Viewport is tested by Model, so this applies to any historical Viewport unit,
                ' sliding or not, and its reveals ignore table 132.
                If Not DoorHardware.Answers("No Lock - No Prep") Is Nothing Then DoorHardware.Answers("No Lock - No Prep").Visible = True
                ' A Viewport frame-only unit ends with no visible answers.
                If UnitTypeDoorHardware = "Frame Only" Then
                    DoorHardware.HideAllAnswers()
                End If
            End If
        End If
        ' "No Lock - No Prep" is hidden for these French-hinged VistaLuxe units at 590. A current
        ' answer still set to it is moved to the flush bolt bore variant when that answer exists.
        If IsVistaLuxe = True AndAlso IsFrenchHinged AndAlso (UnitTypeDoorHardware = "Complete Unit" _
                                                 OrElse UnitTypeDoorHardware = "Mull Kit" _
                                                 OrElse (UnitTypeDoorHardware = "Sash Only" AndAlso (ActiveInactive = "Inactive" _
                                                                                                OrElse SubUnitTypeDoorHardware = "All"))) _
                                            AndAlso Not DoorHardware.CurrentAnswer Is Nothing Then
            ' The sash-only test here has no clause for ManufacturingLine = "Yes". A sash whose
            ' sub unit is not All and whose role is not Inactive therefore keeps "No Lock - No
            ' Prep" as its current answer, even though the earlier VistaLuxe step hid it.
            If DoorHardware.CurrentAnswerBackendName = "No Lock - No Prep" AndAlso Not DoorHardware.Answers("No Lock - Bore Options w/ 2 Point Flush Bolt") Is Nothing Then
                DoorHardware.CurrentAnswer = DoorHardware.Answers("No Lock - Bore Options w/ 2 Point Flush Bolt")
            End If
        End If
        'Bug 34022 - Translation Questions should not be answered for them when using a Quick Answer
        'Bug 34335 - Moved if statement out of the previous block.
        If QATranslate_IsTranslateAllowed(SourceWindow, 18) AndAlso
          (Is4500 = True AndAlso IsSlidingDoor = True) AndAlso
          Not DoorHardware.CurrentAnswer Is Nothing AndAlso
          (DoorHardware.CurrentAnswerBackendName = "Dual Point w/o Keyed Cylinder" Or
          DoorHardware.CurrentAnswerBackendName = "3 Point Lock w/o Keyed Cylinder") Then

            ' The Hardware Color question is read from the Hardware-Accessories group. Without
            ' that group, that question or its current answer, no swap is made, and only the color
            ' "Matte Black" triggers one.
            Dim qg As QuestionGroup = SourceWindow.QuestionGroups("Hardware-Accessories")
            If qg IsNot Nothing Then
                Dim q As Question = qg.Questions("Hardware Color")
                If q IsNot Nothing AndAlso q.CurrentAnswer IsNot Nothing Then
                    If DoorHardware.CurrentAnswerBackendName = "Dual Point w/o Keyed Cylinder" And q.CurrentAnswerBackendName = "Matte Black" Then
                        If Not DoorHardware.Answers("Dual Point w/ Keyed Cylinder") Is Nothing Then
                            DoorHardware.CurrentAnswer = DoorHardware.Answers("Dual Point w/ Keyed Cylinder")
                            DoorHardware.AnsweredBy = AnsweredBy.NOBODY
                        End If
                    End If
                    ' This second test reads the current answer again after the first swap, so at
                    ' most one of the two swaps happens per call.
                    If DoorHardware.CurrentAnswerBackendName = "3 Point Lock w/o Keyed Cylinder" And q.CurrentAnswerBackendName = "Matte Black" Then
                        If Not DoorHardware.Answers("3 Point Lock w/ Keyed Cylinder") Is Nothing Then
                            DoorHardware.CurrentAnswer = DoorHardware.Answers("3 Point Lock w/ Keyed Cylinder")
                            DoorHardware.AnsweredBy = AnsweredBy.NOBODY
                        End If
                    End If
                End If
            End If
        End If
        ' Translation 21 keeps the keyed FSC sliding answer but clears who answered it.
        If QATranslate_IsTranslateAllowed(SourceWindow, 21) Then

            If FSCSlidingDoor = True AndAlso
               Not DoorHardware.CurrentAnswer Is Nothing AndAlso
                (DoorHardware.CurrentAnswerBackendName = "Multi-Point Lock w/ Keyed Cylinder" Or
                 DoorHardware.CurrentAnswerBackendName = "Single Point Lock w/ Keyed Cylinder" Or
                 DoorHardware.CurrentAnswerBackendName = "3 Point Lock w/ Keyed Cylinder") Then
                DoorHardware.AnsweredBy = AnsweredBy.NOBODY
            End If

        End If

        ' Translation 49 makes the same keyed swap as translation 18, with no color condition. It
        ' runs after 18, so with both allowed, the result is the same keyed answer.
        If QATranslate_IsTranslateAllowed(SourceWindow, 49) AndAlso
          (Is4500 = True AndAlso IsSlidingDoor = True) AndAlso
          Not DoorHardware.CurrentAnswer Is Nothing AndAlso
          (DoorHardware.CurrentAnswerBackendName = "Dual Point w/o Keyed Cylinder" Or
          DoorHardware.CurrentAnswerBackendName = "3 Point Lock w/o Keyed Cylinder") Then
            ' Each swap needs the keyed answer to exist. Without it, the unkeyed answer and its
            ' AnsweredBy stay as they are.
            If DoorHardware.CurrentAnswerBackendName = "Dual Point w/o Keyed Cylinder" Then
                If Not DoorHardware.Answers("Dual Point w/ Keyed Cylinder") Is Nothing Then
                    DoorHardware.CurrentAnswer = DoorHardware.Answers("Dual Point w/ Keyed Cylinder")
                    DoorHardware.AnsweredBy = AnsweredBy.NOBODY
                End If
            End If
            If DoorHardware.CurrentAnswerBackendName = "3 Point Lock w/o Keyed Cylinder" Then
                If Not DoorHardware.Answers("3 Point Lock w/ Keyed Cylinder") Is Nothing Then
                    DoorHardware.CurrentAnswer = DoorHardware.Answers("3 Point Lock w/ Keyed Cylinder")
                    DoorHardware.AnsweredBy = AnsweredBy.NOBODY
                End If
            End If
        End If
        If SourceWindow.PropertyBag IsNot Nothing Then
            ' The key is scoped to this window's ID and only matters while a unit type change from
            ' Complete Unit is running. A current answer that filtering just hid falls back to
            ' Undecided, but only if Undecided is visible.
            If SourceWindow.PropertyBag.ContainsKey("RunningUnitTypeChangeFromCompleteUnit::" & SourceWindow.ID.ToString) Then
                ' For example, suppose the table hid the current answer but Undecided was shown
                ' again for a sliding sash; the answer then becomes Undecided. If Undecided is
                ' hidden too, the hidden answer is kept.
                If Not DoorHardware.CurrentAnswer Is Nothing AndAlso DoorHardware.CurrentAnswer.Visible = False AndAlso Not DoorHardware.Answers("Undecided") Is Nothing AndAlso DoorHardware.Answers("Undecided").Visible = True Then
                    DoorHardware.CurrentAnswer = DoorHardware.Answers("Undecided")
                    DoorHardware.AnsweredBy = AnsweredBy.NOBODY
                End If
            End If
        End If
        If DoorHardware IsNot Nothing Then
            ' This runs after every swap above, so for these units the answer is always forced to
            ' "No Lock - Display Bore Options".
            If CC_IsCGImyQ(SourceWindow) Then
                DoorHardware.SetCurrentAnswer("No Lock - Display Bore Options")
                DoorHardware.AnsweredBy = AnsweredBy.NOBODY
            End If
        End If
        ' Validation runs last so that it sees the final visibility and current answer.
        ValidateInternalAnswers(SourceWindow, DoorHardware, StrArray)
        ' ValidateInternalAnswers has already run with the collected names, which is an empty list
        ' for every unit outside the two VistaLuxe blocks. ValidateCurrentQuestion then takes the
        ' question first and the window second, the opposite argument order from the call before
        ' it.
        ValidateCurrentQuestion(DoorHardware, SourceWindow)
    End Sub
#End Region

#End Region


End Class
