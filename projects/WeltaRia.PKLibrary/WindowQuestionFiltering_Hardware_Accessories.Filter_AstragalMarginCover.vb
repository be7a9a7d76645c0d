' Decides which hardware-accessory questions are shown while a window is configured. Each Filter_
' method reads current back-end answers from the window's Unit and Hardware-Accessories questions
' and combines them with CC_ product checks and PK_LookupAttribute table lookups. Each method sets
' its question's Visible to True only when its rule passes, then hands the question to
' ValidateCurrentQuestion. Only the mailslot and peep-site filters also switch a question off, by
' a panel-capability lookup; otherwise a failing rule leaves Visible as it was on entry. Several
' filters read answers of questions that sibling filters handle (Center Closure Seal, Mailslot
' Prep, Peep Site), so their outcome follows whatever those questions currently hold.
Imports ZALDETIA.Components.DynamicComponents.DynamicLib
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits VSAPKLibrary

#Region "03-Hardware-Accessories"
    ''' <summary>
    ''' Two independent paths can show the question: exterior doors that are not vinyl, Vivante or
    ''' VistaLuxe AL, keyed on the Unit Type answer, or double folding doors and windows; the
    ''' exterior-door path is tested first through ElseIf, so a unit matching both never reaches the
    ''' folding rules.
    ''' </summary>
    Private Sub Filter_AstragalMarginCover(ByVal SourceWindow As AWindow, ByRef AstragalMarginCover As Question)
        If AstragalMarginCover Is Nothing Then Exit Sub

        Dim ShowAMC As String = "No"

        ' SashMaterial holds the Unit Type answer (Complete Unit, Mull Kit, Astragal Only, Sash
        ' Only as compared below), while SashMat further down holds the Sash Material answer that
        ' is checked against "Clad".
        Dim SashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim SubUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
        Dim OperationCode As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
        Dim Astragal As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Astragal", True)
        Dim Hinge As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
        Dim SashMat As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        Dim AllStat As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Primary Panel", True)

        Dim IsFoldingDoorOrWindow As Boolean
        Dim IsExteriorDoor As Boolean, IsCommDoor As Boolean
        Dim IsVinyl As Boolean, IsOneWide As Boolean, IsFrenchHinged As Boolean, IsVivante As Boolean, IsVistaLuxeAL As Boolean
        Dim BreakAway As String

        IsFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(SourceWindow)
        IsExteriorDoor = CC_IsExteriorDoor(SourceWindow)
        IsCommDoor = CC_IsCommercialDoor(SourceWindow)
        IsVinyl = CC_IsVinyl(SourceWindow)
        IsOneWide = CC_IsOneWide(SourceWindow)
        IsFrenchHinged = CC_IsFrenchHinged(SourceWindow)
        IsVivante = CC_IsVivante(SourceWindow)
        IsVistaLuxeAL = CC_IsVistaLuxeAL(SourceWindow)

        ' Attribute table "287" is keyed by hinging, sub unit type and operation, so those three
        ' answers must be read first; only the result "Active" is tested below.
        BreakAway = PK_LookupAttribute(SourceWindow, "287", Hinge, SubUnitType, OperationCode)

        If Not (IsVinyl Or IsVivante Or IsVistaLuxeAL) And IsExteriorDoor Then
            If SashMaterial = "Complete Unit" Or SashMaterial = "Mull Kit" Or SashMaterial = "Astragal Only" Then
                ' Example: Complete Unit, Outswing, a unit that is not one wide, non-clad sash,
                ' hinging "L" and any astragal other than the two no-astragal gap choices gives
                ' "Yes"; hinging ASARL, ASR or SAL, or either gap choice, keeps it hidden.
                If OperationCode = "Outswing" And Not (IsOneWide) And Not (SashMat = "Clad") And Not (Hinge = "ASARL" Or Hinge = "ASR" Or Hinge = "SAL") And Not (Astragal = "No Astragal - 3/8"" Gap" Or Astragal = "No Astragal - 1/2"" Gap") Then
                    ShowAMC = "Yes"
                End If
            ElseIf SashMaterial = "Sash Only" Then
                If OperationCode = "Outswing" And Not (SashMat = "Clad") Then
                    ' This reduces to IsFrenchHinged And (SubUnitType = "All" Or BreakAway =
                    ' "Active"): a sash-only order needs french hinging plus either all sub units
                    ' or an active leaf, and commercial doors are then excluded.
                    If (SubUnitType = "All" And IsFrenchHinged) Or (Not (SubUnitType = "All") And BreakAway = "Active" And IsFrenchHinged) Then
                        If Not (IsCommDoor) Then ShowAMC = "Yes"
                    End If
                End If
            End If
        ElseIf IsFoldingDoorOrWindow And Not (IsVistaLuxeAL) Then
            ' IsDouble gates the whole folding path, so single folding units never show the cover
            ' from this branch.
            Dim IsDouble As Boolean = CC_IsDoubleManual(SourceWindow)
            Dim SashOnlyRightActive As Boolean = False, SashOnlyLeftActive As Boolean = False

            ' The helper fills both ByRef flags; only the right-active flag is used by the rule
            ' below.
            GetFoldingDoorWindowSashOnlyInfo_DoorHardware(SourceWindow, SashOnlyRightActive, SashOnlyLeftActive)

            If IsDouble Then
                ' The nested Not tests read as: Complete Unit, Mull Kit, Astragal Only, or Sash
                ' Only with sub unit "All" each show the cover; any other unit type shows it only
                ' when the sash-only right leaf is active.
                If Not (SashMaterial = "Complete Unit") Then
                    If Not (SashMaterial = "Mull Kit") Then
                        If Not (SashMaterial = "Astragal Only") Then
                            If Not (SashMaterial = "Sash Only" And SubUnitType = "All") Then
                                ' The empty branch leaves ShowAMC at "No" when the right leaf is
                                ' not active.
                                If Not (SashOnlyRightActive) Then

                                Else
                                    ShowAMC = "Yes"
                                End If
                            Else
                                ShowAMC = "Yes"
                            End If
                        Else
                            ShowAMC = "Yes"
                        End If
                    Else
                        ShowAMC = "Yes"
                    End If
                Else
                    ShowAMC = "Yes"
                End If
            End If
        End If

        If ShowAMC = "Yes" Then AstragalMarginCover.Visible = True

        ValidateCurrentQuestion(AstragalMarginCover, SourceWindow)
    End Sub

    ''' <summary>
    ''' Sliding, multi-slide and folding units never show the seal; other units are split into
    ''' whole-unit orders and partial sash-only orders.
    ''' </summary>
    Private Sub Filter_CenterClosureSeal(ByVal SourceWindow As AWindow, ByRef CenterClosureSeal As Question)
        If CenterClosureSeal Is Nothing Then Exit Sub

        Dim ShowCCS As String = "No"

        Dim SashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim SubUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
        Dim DoorHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True)
        Dim DoorHardBoring As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Boring", True)
        Dim Astragal As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Astragal", True)
        Dim Hinge As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
        Dim OperationCode As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)

        Dim IsFoldingDoorOrWindow As Boolean, IsMultiSlide As Boolean, IsSlide As Boolean
        Dim BreakAway As String

        IsFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(SourceWindow)
        IsMultiSlide = CC_IsMultiSlide(SourceWindow)
        IsSlide = CC_IsSlidingDoor(SourceWindow)

        BreakAway = PK_LookupAttribute(SourceWindow, "287", Hinge, SubUnitType, OperationCode)

        If Not (IsFoldingDoorOrWindow Or IsMultiSlide Or IsSlide) Then
            If SashMaterial = "Complete Unit" Or SashMaterial = "Mull Kit" Or (SashMaterial = "Sash Only" And SubUnitType = "All") Then
                ' Whole-unit orders need exactly the 1/2" gap choice; the 3/8" gap does not
                ' qualify here.
                If Astragal = "No Astragal - 1/2"" Gap" Then
                    ShowCCS = "Yes"
                End If

            ElseIf SashMaterial = "Sash Only" Then
                ' Because the final term also requires Astragal to contain "No Astragal", the
                ' result is True exactly when that holds and BreakAway is "Active"; the
                ' door-hardware and boring terms cannot change it. Example: Sash Only, sub unit
                ' "Left", astragal "No Astragal - 3/8"" Gap", active leaf gives "Yes".
                If (Astragal.Contains("No Astragal") Or
                    ((DoorHardware = "No Lock - No Prep" Or DoorHardware = "No Lock - Display Bore Options") And DoorHardBoring = "None")) And
                    BreakAway = "Active" And Astragal.Contains("No Astragal") Then
                    ShowCCS = "Yes"
                End If
            End If
        End If

        If ShowCCS = "Yes" Then CenterClosureSeal.Visible = True

        ' For commercial doors with any boring answer other than "None" or empty, the "Adjustable
        ' Pile" answer is hidden whether or not the seal question itself became visible.
        If CC_IsCommercialDoor(SourceWindow) Then
            If Not (DoorHardBoring = "None") And Not (DoorHardBoring = "") Then
                CenterClosureSeal.Answers.SetVisible(False, "Adjustable Pile")
            End If
        End If

        ValidateCurrentQuestion(CenterClosureSeal)
    End Sub

    ''' <summary>
    ''' Shown only for wood sash on non-sliding, non-folding units whose Center Closure Seal answer
    ''' is "No Closure - Field Apply" and that pass CC_IsPhase2, so this follows whatever the seal
    ''' question currently holds.
    ''' </summary>
    Private Sub Filter_RadiusEdgePrep(ByVal SourceWindow As AWindow, ByRef RadiusEdgePrep As Question)
        If RadiusEdgePrep Is Nothing Then Exit Sub

        Dim ShowR As String = "No"

        Dim SubUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True)
        Dim SashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        Dim CenterClosureSeal As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Center Closure Seal", True)
        Dim Hinge As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
        Dim OperationCode As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)

        Dim IsFoldingDoorOrWindow As Boolean, IsMultiSlide As Boolean, IsSlide As Boolean
        Dim IsPhase2 As Boolean

        IsFoldingDoorOrWindow = CC_IsFoldingDoorOrWindow(SourceWindow)
        IsMultiSlide = CC_IsMultiSlide(SourceWindow)
        IsSlide = CC_IsSlidingDoor(SourceWindow)
        IsPhase2 = CC_IsPhase2(SourceWindow)

        If SashMaterial = "Wood" And Not (IsFoldingDoorOrWindow Or IsMultiSlide Or IsSlide) Then
            If CenterClosureSeal = "No Closure - Field Apply" Then
                If IsPhase2 Then ShowR = "Yes"
            End If
        End If

        If ShowR = "Yes" Then RadiusEdgePrep.Visible = True

        ValidateCurrentQuestion(RadiusEdgePrep)
    End Sub

    ''' <summary>
    ''' Two independent rules can each set ShowJRP; the second is checked even when the first
    ''' failed, so it can show the plate for any sash material or an AllStat unit.
    ''' </summary>
    Private Sub Filter_JambReinforcementPlate(ByVal SourceWindow As AWindow, ByRef JambReinforcementPlate As Question)
        If JambReinforcementPlate Is Nothing Then Exit Sub

        Dim ShowJRP As String = "No"

        Dim IsOnDevServer As Boolean = CC_IsUserOnDevServer(SourceWindow)

        Dim SashCatalog As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim SashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        Dim Hinge As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
        Dim DoorHardware As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True)
        Dim DoorHardBoring As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Boring", True)
        Dim Deadlockbore As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Deadlock Bore", True)

        Dim IsVistaLuxe As Boolean
        Dim IsAllStat As Boolean, IsNewKDoorPanels As Boolean

        IsVistaLuxe = CC_IsVistaLuxe(SourceWindow)
        IsAllStat = CC_IsAllStat(SourceWindow)
        IsNewKDoorPanels = CC_IsNewKDoorPanels(SourceWindow)

        If SashMaterial = "Fiberglass" And Not (IsAllStat) Then
            If (SashCatalog = "Complete Unit" Or SashCatalog = "Mull Kit" Or SashCatalog = "Frame Only") And (Hinge = "L" Or Hinge = "R" Or Hinge = "SAL" Or Hinge = "ASR") Then
                ' A deadlock bore counts only when its answer is non-empty and is neither "No
                ' Deadlock Bore" nor "No".
                If Not (Deadlockbore = "No Deadlock Bore") And Not (Deadlockbore = "") And Not (Deadlockbore = "No") Then
                    ShowJRP = "Yes"
                End If

            End If
        End If

        ' Example: boring "Bore 2 Holes : 2-1/8""", Unit Type "Frame Only", hinging "R" and a unit
        ' that is not VistaLuxe gives "Yes" through this rule alone.
        If (DoorHardBoring = "Bore 2 Holes : 2-1/8""" Or DoorHardBoring = "Bore 2 Holes : 2-1/8"" with 1-1/2"" Deadlock") _
         And (SashCatalog = "Complete Unit" Or SashCatalog = "Mull Kit" Or SashCatalog = "Frame Only") _
         And Not (IsVistaLuxe) And (Hinge = "L" Or Hinge = "R" Or Hinge = "SAL" Or Hinge = "ASR") Then
            ShowJRP = "Yes"
        End If

        If ShowJRP = "Yes" Then JambReinforcementPlate.Visible = True

        ValidateCurrentQuestion(JambReinforcementPlate)
    End Sub

    ''' <summary>
    ''' Fiberglass, non-AllStat units of type Complete Unit, Mull Kit or Sash Only qualify first,
    ''' then the panel style must be mailslot capable.
    ''' </summary>
    Private Sub Filter_MailslotPrep(ByVal SourceWindow As AWindow, ByRef MailslotPrep As Question)
        If MailslotPrep Is Nothing Then Exit Sub

        Dim ShowMP As String = "No"

        Dim SashCatalog As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim SashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)

        Dim PanelStyle As String
        Dim IsAllStat As Boolean
        Dim MailSlotCapable As Object

        IsAllStat = CC_IsAllStat(SourceWindow)

        If SashMaterial = "Fiberglass" And Not (IsAllStat) Then
            If SashCatalog = "Complete Unit" Or SashCatalog = "Mull Kit" Or SashCatalog = "Sash Only" Then
                ShowMP = "Yes"
            End If
        End If

        If ShowMP = "Yes" Then MailslotPrep.Visible = True

        ' Additional MailSlot Filtering by panel style
        If (MailslotPrep.Visible = True) Then
            ' The capability check tests Visible rather than ShowMP, so a question already visible
            ' on entry is also checked against the panel style and can be hidden here.
            PanelStyle = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True)

            ' Attribute table "212" is keyed only by panel style; the "-" arguments fill the two
            ' unused key slots.
            MailSlotCapable = PK_LookupAttribute(SourceWindow, "212", PanelStyle, "-", "-")

            ' Any lookup result other than the text "True", including an empty one, hides the
            ' question.
            If MailSlotCapable <> "True" Then
                MailslotPrep.Visible = False
            End If
        End If

        ValidateCurrentQuestion(MailslotPrep)
    End Sub

    ''' <summary>
    ''' Depends on the Mailslot Prep answer, so the location is offered only once that question
    ''' holds "Yes" on a fiberglass sash.
    ''' </summary>
    Private Sub Filter_MailslotLocation(ByVal SourceWindow As AWindow, ByRef MailslotLocation As Question)
        If MailslotLocation Is Nothing Then Exit Sub

        Dim ShowML As String = "No"

        Dim SashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        Dim Mailslot As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Mailslot Prep", True)

        If SashMaterial = "Fiberglass" And Mailslot = "Yes" Then
            ShowML = "Yes"
        End If

        If ShowML = "Yes" Then MailslotLocation.Visible = True

        ValidateCurrentQuestion(MailslotLocation)
    End Sub

    ''' <summary>
    ''' Follows the mailslot pattern, but a Craftsman model qualifies as well as fiberglass sash,
    ''' and corner sections are excluded along with AllStat, folding and sliding units.
    ''' </summary>
    Private Sub Filter_PeepSite(ByVal SourceWindow As AWindow, ByRef PeepSite As Question)
        If PeepSite Is Nothing Then Exit Sub

        Dim ShowPS As String = "No"

        Dim IsFolding As Boolean, IsMulti As Boolean, IsSlide As Boolean, IsCorner As Boolean
        Dim IsAllStat As Boolean

        IsFolding = CC_IsFoldingDoorOrWindow(SourceWindow)
        IsMulti = CC_IsMultiSlide(SourceWindow)
        IsSlide = CC_IsSlidingDoor(SourceWindow)
        IsCorner = CC_IsCornerSection(SourceWindow)

        Dim SashCatalog As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        Dim SashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        Dim Model As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)

        Dim PanelStyle As String
        Dim PeepSiteCapable As Object

        IsAllStat = CC_IsAllStat(SourceWindow)

        If (SashMaterial = "Fiberglass" Or Model = "Craftsman") And Not (IsAllStat Or IsFolding Or IsMulti Or IsSlide Or IsCorner) Then
            If SashCatalog = "Complete Unit" Or SashCatalog = "Mull Kit" Or SashCatalog = "Sash Only" Then
                ShowPS = "Yes"
            End If
        End If

        If ShowPS = "Yes" Then PeepSite.Visible = True

        ' Disable Peep Site on door panels that cannot take one
        If (PeepSite.Visible = True) Then
            PanelStyle = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True)

            ' Attribute table "211" gives peep-site capability per panel style; the check runs on
            ' Visible, so a question visible on entry is also tested and may be hidden.
            PeepSiteCapable = PK_LookupAttribute(SourceWindow, "211", PanelStyle, "-", "-")

            If PeepSiteCapable <> "True" Then
                PeepSite.Visible = False
            End If
        End If

        ValidateCurrentQuestion(PeepSite)
    End Sub

    Private Sub Filter_PeepSiteLocation(ByVal SourceWindow As AWindow, ByRef PeepSiteLocation As Question)
        If PeepSiteLocation Is Nothing Then Exit Sub

        Dim ShowPSL As String = "No"

        Dim SashMaterial As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True)
        Dim PeepSiteSetup As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Peep Site", True)
        Dim Model As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)

        ' Either the install or the prep choice on the Peep Site question makes the location
        ' relevant; any other answer keeps it hidden.
        If (SashMaterial = "Fiberglass" Or Model = "Craftsman") And (PeepSiteSetup = "Install Peep Site" Or PeepSiteSetup = "Prep for Peep Site") Then
            ShowPSL = "Yes"
        End If

        If ShowPSL = "Yes" Then PeepSiteLocation.Visible = True

        ValidateCurrentQuestion(PeepSiteLocation)
    End Sub

    ''' <summary>
    ''' Only pivot doors that are not VistaLuxe AL, ordered as Frame Only or Sash Only, show the
    ''' prep question.
    ''' </summary>
    Private Sub Filter_PivotHardwarePrepQuestion(ByVal SourceWindow As AWindow, ByRef PivotHardwarePrep As Question)
        If PivotHardwarePrep Is Nothing Then Exit Sub

        Dim ShowPHP As String = "No"

        Dim SashCatalog As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)

        If CC_IsPivotDoor(SourceWindow) And Not (CC_IsVistaLuxeAL(SourceWindow)) Then
            If (SashCatalog = "Frame Only" Or SashCatalog = "Sash Only") Then
                ShowPHP = "Yes"
            End If
        End If

        If ShowPHP = "Yes" Then PivotHardwarePrep.Visible = True

        ValidateCurrentQuestion(PivotHardwarePrep)
    End Sub

    Private Sub Filter_PivotPointLocationQuestion(ByVal SourceWindow As AWindow,
                                                  ByRef PivotPointLocation As Question,
                                                  ByRef SpecifyPivotPointLocation As Question)

        ' Both questions must exist; if either is missing neither is shown or validated.
        If PivotPointLocation Is Nothing Then Exit Sub
        If SpecifyPivotPointLocation Is Nothing Then Exit Sub

        If CC_IsPivotDoor(SourceWindow) Then
            ' Every pivot door shows the location question; the branches below only narrow its
            ' answer list.
            PivotPointLocation.Visible = True
            Dim OperationCode As String = ""
            ' Non-VistaLuxe AL doors lose "Standard 2/3 - 1/3" and both Max Opening choices, while
            ' VistaLuxe AL doors lose "Standard 10"" and one Max Opening choice chosen by
            ' operation.
            If Not CC_IsVistaLuxeAL(SourceWindow) Then
                'Restrictions for the non Vista Luxe doors
                PivotPointLocation.Answers.SetVisible(False, "Standard 2/3 - 1/3")
                PivotPointLocation.Answers.SetVisible(False, "Max Opening (6 3/16"" inside frame to open panel)")
                PivotPointLocation.Answers.SetVisible(False, "Max Opening (5 9/16"" inside frame to open panel)")
            Else
                'Restrictions for the vista luxe door
                OperationCode = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True)
                PivotPointLocation.Answers.SetVisible(False, "Standard 10""")
                ' Inswing keeps the 6 3/16" choice and Outswing keeps the 5 9/16" choice; any
                ' other operation value keeps both.
                If OperationCode = "Inswing" Then
                    PivotPointLocation.Answers.SetVisible(False, "Max Opening (5 9/16"" inside frame to open panel)")
                ElseIf OperationCode = "Outswing" Then
                    PivotPointLocation.Answers.SetVisible(False, "Max Opening (6 3/16"" inside frame to open panel)")
                End If
            End If
        End If

        ValidateCurrentQuestion(PivotPointLocation)

        ' This back-end value is read after ValidateCurrentQuestion has run on PivotPointLocation,
        ' and only the answer "Specify" shows the follow-up question.
        Dim PivotPointLocationFromOutOfFrame = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Pivot Point Location (From Outside of Frame)", True)
        If PivotPointLocationFromOutOfFrame = "Specify" Then
            SpecifyPivotPointLocation.Visible = True
        End If
        ValidateCurrentQuestion(SpecifyPivotPointLocation)

    End Sub

#End Region

End Class
