' Works out the part-profile code for one stile, rail, intermediate member or infill panel of a
' door or window panel, and returns it as a string. It first reads the unit's configuration
' answers and the BOM instructions on the panel assembly and on the part. For stiles on folding
' and multi-slide units, it then derives a sticking type from the hinging side, the panel
' position, the lock hardware and the pocket or stacking answers. Next it reads the part's overall
' width and settles a construction, and walks nested tables keyed by part description, sticking
' type, panel thickness, sticking style and width. Any path that leaves no profile returns 9999.
Option Strict Off
Option Explicit On

Imports ZALDETIA.PariadigmPlus.Interface
Imports WeltaRia.Utility
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region " Bill of Materials Methods "
    ''' <summary>
    ''' Takes the unit, the panel assembly the part belongs to, and the part itself. The panel
    ''' assembly supplies hinging, designation and the lock and astragal locations. The part
    ''' supplies its description and overall widths. The result is a profile code string and is
    ''' never empty, because the last step replaces an empty result with 9999.
    ''' </summary>
    Private Function GetPartProfile_WoodStilesAndRails_FoldingDoors(ByVal oWindow As AWindow, ByVal oPanelAssembly As MultilevelBom, ByVal oStileRailPart As MultilevelBomPart) As String

        ' Starts empty so that the check at the end can catch any branch that assigns nothing.
        Dim sPartProfile As String = ""


        Dim sAstragalLocation As String
        Dim sLockStileLocation As String
        Dim sPartDescription As String
        Dim sPanelHinging As String
        Dim sHomeConstr As String
        Dim sPanelOperation As String
        ' Declared Single despite its prefix. It is compared with the Integer panel number and
        ' used in Mod arithmetic, which Option Strict Off allows without explicit casts.
        Dim iNumberOfPanelsWide As Single
        Dim bStandardWidth As Boolean
        Dim iPanelNum As Integer
        Dim sSashDoorHardware As String
        Dim sLockStile As String
        Dim sStileLocksOnPrimaryPanel As String
        Dim sPerf As String
        Dim bImpact As Boolean
        Dim bMulti As Boolean
        Dim bFoldingWindow As Boolean
        Dim bFoldingDoor As Boolean
        Dim bFoldingFullGlass As Boolean
        Dim sPrimaryPanel As String
        Dim sFloatingPanel As String
        Dim bIsSingleManual As Boolean
        Dim sNumberOfLeftPanels As String
        Dim sNumberOfRightPanels As String
        Dim sGlassThickness As String
        Dim sGlassType As String
        Dim sRailStileWoodConstr As String
        Dim sPanelProf As String
        Dim sPanelGroove As String
        Dim iLeftPanels As Single
        Dim iRightPanels As Single
        Dim sPanelSticking As String
        Dim sPanelStickingType As String
        Dim bFullGlass As Boolean
        Dim bCraftsmanDoors As Boolean
        Dim bIsTripleGlazed As Boolean
        Dim sPocket As String
        Dim sPanelWidth As String
        Dim sFingerjoints As String
        Dim sFingerjointStiles As String
        Dim sSashMaterial As String
        Dim sSashConstruction As String
        Dim sModel As String
        Dim sPanelStyle As String
        Dim sStackingDirection As String
        Dim dblPanelStickingWidth As Single
        ' Holds the part width minus one or two sticking widths; it is set in the instruction loop
        ' further down.
        Dim dbOverallStileRailInsideProbeDim As Single

        ' Each answer is read by section and question name from the unit. Later code compares
        ' these strings exactly; for example, the thickness must equal 1 3/4" or 2 1/4" including
        ' the inch mark. Any other spelling falls through every table to the 9999 fallback.
        sPanelWidth = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True, "")
        sFingerjoints = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoints", True, "")
        sFingerjointStiles = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Fingerjoint Stiles", True, "")
        sHomeConstr = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
        sSashMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
        sPanelStickingType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Sticking", True, "")
        sSashConstruction = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Construction", True, "")
        ' The door hardware and stile-lock answers are later tested with Contains. So Multi-Point,
        ' Single Point, Flush Bolts or Concealed Shoot Bolts can sit anywhere inside a longer
        ' answer and still match.
        sSashDoorHardware = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Door Hardware", True, "")
        sLockStile = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Stile Locks", True, "")
        sStileLocksOnPrimaryPanel = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Stile Locks on Primary Panel", True, "")
        sPerf = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
        bImpact = CC_IsImpact(oWindow)
        ' Folding door or folding window sends stiles through the folding sticking rules.
        ' Multi-slide sends them through the sliding rules and also picks the multi-slide bottom
        ' rail profiles in the second width bucket.
        bFoldingDoor = CC_IsFoldingDoor(oWindow)
        bMulti = CC_IsMultiSlide(oWindow)
        bFoldingWindow = CC_IsFoldingWindow(oWindow)
        sModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")

        'Very Common Used Information
        sPanelStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")
        ' The stacking direction is read only in the Stationary case of the multi-slide rules.
        sStackingDirection = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Stacking Direction", True, "")
        ' Sticking width per edge. The instruction loop subtracts it once from outer stiles and
        ' rails, and twice from intermediates.
        dblPanelStickingWidth = GetSRPanelStickingWidth(oWindow)
        sPanelOperation = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True, "")
        'END
        bCraftsmanDoors = (sPanelStyle = "8 Panels" Or sPanelStyle = "6 Panels" Or sPanelStyle = "PL 4082" Or sPanelStyle = "S 4082" Or sPanelStyle = "T 4082")

        ' Full glass is tied to one named series when that series is multi-slide. The folding
        ' variant on the next line is the same series on folding doors or windows. These flags
        ' switch the Extruded tables to their own width cascades.
        bFullGlass = (oWindow.SeriesName = "VistaLuxe Collection" And bMulti)
        bFoldingFullGlass = (oWindow.SeriesName = "VistaLuxe Collection" And (bFoldingDoor Or bFoldingWindow))
        ' Glass thickness and glass type matter only when choosing a flat infill panel for
        ' full-glass extruded units.
        sGlassThickness = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True, "")
        sGlassType = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True, "")

        ' When the glass answer is Other, the Other Glass answer replaces it. The later Contains
        ' checks for Triple, Insulated or Solar then look at that text instead.
        If sGlassType = "Other" Then
            sGlassType = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Other Glass", True, "")
        End If

        ' Used together with the glass thickness and type, and only in the flat-panel choice near
        ' the end.
        bIsTripleGlazed = CC_IsTripleGlazed(oWindow)

        ' Panel profile and panel groove matter only in the infill-panel branch at the end of the
        ' method.
        sPanelProf = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Profile", True, "")
        sPanelGroove = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Groove", True, "")
        ' The pocket answer only decides whether an end stile of a multi-slide unit is a lock
        ' stile or an interior meeting stile.
        sPocket = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Pocket", True, "")

        ' Each BOM instruction is read only when it is present, so a missing instruction leaves an
        ' empty string. An empty location never equals a non-empty part description, so that stile
        ' is handled as an end stile.
        sAstragalLocation = ""
        If oPanelAssembly.Instructions("Astragal Location") IsNot Nothing Then
            sAstragalLocation = oPanelAssembly.Instructions("Astragal Location").Value
        End If

        ' Comparing the part description with this value is how both the folding rules and the
        ' multi-slide rules recognise the lock stile.
        sLockStileLocation = ""
        If oPanelAssembly.Instructions("Lock Stile Location") IsNot Nothing Then
            sLockStileLocation = oPanelAssembly.Instructions("Lock Stile Location").Value
        End If

        ' The part description is the main key of the method. It selects the stile rules, the rail
        ' tables, the intermediate tables or the panel infill tables. An empty description matches
        ' no named case and ends as 9999.
        sPartDescription = ""
        If oStileRailPart.Instructions("Part Description") IsNot Nothing Then
            sPartDescription = oStileRailPart.Instructions("Part Description").Value
        End If

        ' Panel hinging is matched against Left, Right and Stationary. It decides which side
        ' counts as hinged and which panel parity gets bolts.
        sPanelHinging = ""
        If oPanelAssembly.Instructions("Panel Hinging") IsNot Nothing Then
            sPanelHinging = oPanelAssembly.Instructions("Panel Hinging").Value
        End If


        ' Defaults to True and becomes False only when the instruction exists and its text is
        ' anything other than True.
        bStandardWidth = True
        If oStileRailPart.Instructions("Standard Width") IsNot Nothing Then
            bStandardWidth = (oStileRailPart.Instructions("Standard Width").Value = "True")
        End If

        ' Stays 0 when the unit has no parent windowset or the layout question is missing. With 0,
        ' the last-panel checks below match only a panel number of 0.
        iNumberOfPanelsWide = 0.0#
        If oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then _
                iNumberOfPanelsWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If
        ' The panel number comes from a designation such as P3. It needs more than one character
        ' and must contain P, and every P is stripped before the numeric test. P3 gives 3 and P12
        ' gives 12. P alone, or a non-numeric remainder, leaves 0, which fails every panel-1
        ' check.
        iPanelNum = 0
        If oPanelAssembly.Instructions("Panel Designation") IsNot Nothing Then
            If oPanelAssembly.Instructions("Panel Designation").Value.Length > 1 Then
                If oPanelAssembly.Instructions("Panel Designation").Value.Contains("P") Then
                    ' IsNumeric guards CInt, so a designation like PX leaves the panel number at 0
                    ' instead of throwing.
                    If IsNumeric(Replace(oPanelAssembly.Instructions("Panel Designation").Value, "P", "")) Then
                        iPanelNum = CInt(Replace(oPanelAssembly.Instructions("Panel Designation").Value, "P", ""))
                    End If
                End If
            End If
        End If

        ' N/A is the default sticking and matches no case in the stile dispatch. A stile on a unit
        ' that is neither folding nor multi-slide therefore ends as 9999, unless the single-panel
        ' override further down applies.
        sPanelSticking = "N/A"
        Dim dbOverallStileRailWidth As Single
        ' Folding rules apply to any part whose description contains Stile on a folding door or
        ' window. They are tested before the multi-slide rules, so a unit flagged both ways
        ' follows these. The left and right panel counts are read only here.
        If sPartDescription.Contains("Stile") And (bFoldingDoor Or bFoldingWindow) Then
            sPrimaryPanel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Primary Panel", True, "")
            sFloatingPanel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Floating Panels", True, "")
            bIsSingleManual = CC_IsSingleManual(oWindow)
            sNumberOfLeftPanels = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Left Panels", True, "")
            sNumberOfRightPanels = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Right Panels", True, "")

            ' An empty or non-numeric count stays 0. A 0 on either side makes the bolted
            ' lock-stile fallback below choose Hinged-w/Kerfs instead of Secondary.
            iLeftPanels = 0.0#
            If IsNumeric(sNumberOfLeftPanels) Then
                iLeftPanels = CSng(sNumberOfLeftPanels)
            End If

            iRightPanels = 0.0#
            If IsNumeric(sNumberOfRightPanels) Then
                iRightPanels = CSng(sNumberOfRightPanels)
            End If

            ' A stile that is neither the lock stile nor the astragal location is an end stile.
            ' Its sticking depends on its side and on how the panel is hinged. A description other
            ' than Left Stile or Right Stile keeps N/A.
            If sPartDescription <> sLockStileLocation And sPartDescription <> sAstragalLocation Then
                'End Bifold Door and all other doors where there is a dedicated meet rail
                Select Case sPartDescription
                    Case "Left Stile"
                        Select Case sPanelHinging
                            ' On a left stile of a left-hinged or stationary panel, only panel 1
                            ' gets kerfs. Left stiles of panel 2 onward get the no-kerf profile.
                            Case "Left", "Stationary"
                                'bifold doors where there is a dedicated meet rail.
                                If iPanelNum = 1 Then
                                    sPanelSticking = "Hinged-w/Kerfs"
                                Else
                                    sPanelSticking = "Hinged-No Kerfs"
                                End If
                            Case "Right"
                                ' Right hinging counts panels from the right as Panels Wide + 1 -
                                ' panel number. Not binds looser than =, so the test means that
                                ' count is odd. With 4 wide, panel 4 gives 1 and panel 2 gives 3,
                                ' so they get bolts when the stile-lock answer names them. Panels
                                ' 3 and 1 give 2 and 4 and get Hinged-w/Kerfs. Flush bolts are
                                ' tested first, so an answer naming both picks flush bolts.
                                If sLockStile.Contains("Flush Bolts") And Not (iNumberOfPanelsWide + 1 - iPanelNum) Mod 2 = 0 Then
                                    sPanelSticking = "Hinged-Flushbolts"
                                ElseIf sLockStile.Contains("Concealed Shoot Bolts") And Not (iNumberOfPanelsWide + 1 - iPanelNum) Mod 2 = 0 Then
                                    sPanelSticking = "Hinged-Shootbolts"
                                Else
                                    sPanelSticking = "Hinged-w/Kerfs"
                                End If
                        End Select

                    Case "Right Stile"
                        Select Case sPanelHinging
                            Case "Left"
                                ' Left hinging counts from the left, so odd panels 1, 3, 5 get
                                ' bolts on their right stile when the stile-lock answer names
                                ' them. Even panels get Hinged-w/Kerfs.
                                If sLockStile.Contains("Flush Bolts") And Not iPanelNum Mod 2 = 0 Then
                                    sPanelSticking = "Hinged-Flushbolts"
                                ElseIf sLockStile.Contains("Concealed Shoot Bolts") And Not iPanelNum Mod 2 = 0 Then
                                    sPanelSticking = "Hinged-Shootbolts"
                                Else
                                    sPanelSticking = "Hinged-w/Kerfs"
                                End If
                            Case "Right", "Stationary"
                                ' Only the right stile of the last panel gets kerfs. The Single
                                ' panel count is compared with the Integer panel number, so 4 wide
                                ' matches panel 4. A missing count of 0 matches only a panel
                                ' number of 0.
                                If iPanelNum = iNumberOfPanelsWide Then
                                    sPanelSticking = "Hinged-w/Kerfs"
                                Else
                                    sPanelSticking = "Hinged-No Kerfs"
                                End If
                        End Select

                End Select
            ElseIf sPartDescription = sAstragalLocation Then
                'Meeting Rail
                Dim bIsSecondaryMultiBolt As Boolean = sLockStile.Contains("Concealed Shoot Bolts")
                ' On the astragal stile, shoot bolts apply only with the same parity the bolted
                ' end stiles use: odd from the left for Left hinging, odd from the right for Right
                ' hinging. Flush bolts alone do not change the result. Every other combination,
                ' including Stationary, gives plain Secondary.
                If bIsSecondaryMultiBolt And _
                    sPanelHinging = "Left" And _
                    Not iPanelNum Mod 2 = 0 Then
                    sPanelSticking = "Secondary-Shootbolts"
                ElseIf bIsSecondaryMultiBolt And _
                    sPanelHinging = "Right" And _
                    Not (iNumberOfPanelsWide + 1 - iPanelNum) Mod 2 = 0 Then
                    If bIsSecondaryMultiBolt Then
                        sPanelSticking = "Secondary-Shootbolts"
                    End If
                Else
                    ' Reached for Stationary panels, for the other parity, and for any stile-lock
                    ' answer without Concealed Shoot Bolts.
                    sPanelSticking = "Secondary"
                End If

            ElseIf sPartDescription = sLockStileLocation Then
                'Lock Stile
                Dim bSingleManualLock As Boolean = (sSashDoorHardware.Contains("Single Point") Or sSashDoorHardware.Contains("Custom Lock"))
                ' Multi-point is tested before single point in the If chain below. Hardware text
                ' containing both Multi-Point and Single Point therefore gives the multi-point
                ' profile.
                Dim bMultiLock As Boolean = (sSashDoorHardware.Contains("Multi-Point"))
                ' Both bolt-only flags need the hardware to be empty or contain No Lock. Both can
                ' be true when the stile-lock answer names both bolt kinds.
                Dim bSecondaryFlushBoltsLock As Boolean = (sSashDoorHardware = "" Or sSashDoorHardware.Contains("No Lock")) And sLockStile.Contains("Flush Bolts")
                Dim bSecondaryConcealedShootBoltsLock As Boolean = (sSashDoorHardware = "" Or sSashDoorHardware.Contains("No Lock")) And sLockStile.Contains("Concealed Shoot Bolts")

                If sLockStileLocation = sPartDescription And sAstragalLocation <> sPartDescription Then
                    ' Any multi-point hardware makes this the primary multi-point lock stile,
                    ' whatever the hinging or panel position.
                    If bMultiLock Then
                        '???'??? This is not good... since we still do not know which panel is the Primary panel on any Multi-Slide door types it cannot be concluded here that 
                        '???'??? the Primary Panel is being used unless they have specifically stated that a stile lock is being placed on the Primary Panel.
                        sPanelSticking = "Primary Multi-Point"
                    ElseIf bSingleManualLock Then
                        sPanelSticking = "Primary Single-Point"
                    ElseIf (bSecondaryFlushBoltsLock Or bSecondaryConcealedShootBoltsLock) Then
                        ' Bolt-only lock stiles use the end-stile parity rule: odd panel numbers
                        ' for Left hinging, odd count from the right for Right hinging. When both
                        ' bolt kinds are named, shoot bolts are assigned last and win. If Stile
                        ' Locks on Primary Panel is exactly No, the result is replaced with
                        ' Primary Single-Point.
                        If sPanelHinging = "Left" And Not iPanelNum Mod 2 = 0 Then
                            If bSecondaryFlushBoltsLock Then
                                sPanelSticking = "Hinged-Flushbolts"
                            End If
                            ' Runs after the flush-bolt assignment, so it overrides it when both
                            ' flags are set.
                            If bSecondaryConcealedShootBoltsLock Then
                                sPanelSticking = "Hinged-Shootbolts"
                            End If
                            If sStileLocksOnPrimaryPanel = "No" Then
                                sPanelSticking = "Primary Single-Point"
                            End If
                        ElseIf sPanelHinging = "Right" And Not (iNumberOfPanelsWide + 1 - iPanelNum) Mod 2 = 0 Then
                            If bSecondaryFlushBoltsLock Then
                                sPanelSticking = "Hinged-Flushbolts"
                            End If
                            If bSecondaryConcealedShootBoltsLock Then
                                sPanelSticking = "Hinged-Shootbolts"
                            End If
                            If sStileLocksOnPrimaryPanel = "No" Then
                                sPanelSticking = "Primary Single-Point"
                            End If
                        Else
                            ' Lock stiles on the other parity, and all Stationary ones, become
                            ' Secondary only when both panel counts are above zero. With panels on
                            ' one side only, or with unreadable counts, they become
                            ' Hinged-w/Kerfs.
                            If iLeftPanels > 0.0# And iRightPanels > 0.0# Then
                                sPanelSticking = "Secondary"
                            Else
                                sPanelSticking = "Hinged-w/Kerfs"
                            End If
                        End If
                    Else
                        ' Hardware that is none of multi-point, single point, custom lock or a
                        ' bolt-only setup lands here. For example, empty hardware with no bolts in
                        ' the stile-lock answer gives Primary Single-Point.
                        sPanelSticking = "Primary Single-Point"
                    End If
                End If
            End If

        ElseIf sPartDescription.Contains("Stile") And bMulti Then

            ' Sliding rules: every stile on a multi-slide unit starts as Exterior Meeting Stile,
            ' and only the cases below change it.
            sPanelSticking = "Exterior Meeting Stile"

            ' End stiles are decided by hinging side, panel position and pocket. A stile that
            ' matches no case keeps Exterior Meeting Stile.
            If sPartDescription <> sLockStileLocation And sPartDescription <> sAstragalLocation Then
                'End Bifold Door and all other doors where there is a dedicated meet rail
                Select Case sPanelHinging
                    Case "Left"

                        ' The right stile of the last panel is a lock stile. Panel 1's left stile
                        ' is a lock stile unless a left or both-sides pocket is chosen; then it,
                        ' like every other left stile, is an interior meeting stile. With 3 wide:
                        ' P3 right stile gives Lock Stile, P2 left stile gives Interior Meeting
                        ' Stile, and P2 right stile stays Exterior Meeting Stile.
                        If iNumberOfPanelsWide = iPanelNum And sPartDescription = "Right Stile" Then
                            sPanelSticking = "Lock Stile"
                        ElseIf iPanelNum = 1 And sPartDescription = "Left Stile" And sPocket <> "Pocket on Left - OSV" And sPocket <> "Pocket on Both Sides" Then
                            sPanelSticking = "Lock Stile"
                        ElseIf iPanelNum = 1 And sPartDescription = "Left Stile" And (sPocket = "Pocket on Left - OSV" Or sPocket = "Pocket on Both Sides") Then
                            sPanelSticking = "Interior Meeting Stile"
                        ElseIf sPartDescription = "Left Stile" Then
                            sPanelSticking = "Interior Meeting Stile"
                        End If

                    ' Mirrors Left hinging. Panel 1's left stile is a lock stile, and the last
                    ' panel's right stile is a lock stile unless a right or both-sides pocket is
                    ' chosen. Every other right stile is interior, and other left stiles stay
                    ' exterior.
                    Case "Right"

                        If iPanelNum = 1 And sPartDescription = "Left Stile" Then
                            sPanelSticking = "Lock Stile"
                        ElseIf iNumberOfPanelsWide = iPanelNum And sPartDescription = "Right Stile" And sPocket <> "Pocket on Right - OSV" And sPocket <> "Pocket on Both Sides" Then
                            sPanelSticking = "Lock Stile"
                        ElseIf iNumberOfPanelsWide = iPanelNum And sPartDescription = "Right Stile" And (sPocket = "Pocket on Right - OSV" Or sPocket = "Pocket on Both Sides") Then
                            sPanelSticking = "Interior Meeting Stile"
                        ElseIf sPartDescription = "Right Stile" Then
                            sPanelSticking = "Interior Meeting Stile"
                        End If

                    ' The two outermost stiles become interior meeting stiles.
                    Case "Stationary"

                        If iPanelNum = 1 And sPartDescription = "Left Stile" Then
                            sPanelSticking = "Interior Meeting Stile"
                        ElseIf iNumberOfPanelsWide = iPanelNum And sPartDescription = "Right Stile" Then
                            sPanelSticking = "Interior Meeting Stile"
                        ElseIf sStackingDirection = "Stack Left to Right - OSV" Then
                            If sPartDescription = "Right Stile" Then
                                sPanelSticking = "Interior Meeting Stile"
                            End If
                        ElseIf sStackingDirection = "Stack Right to Left - OSV" Then
                            If sPartDescription = "Left Stile" Then
                                sPanelSticking = "Interior Meeting Stile"
                            End If
                        End If

                End Select

            ElseIf sPartDescription = sLockStileLocation Then
                'Lock Stile
                sPanelSticking = "Lock Stile"
            ElseIf sPartDescription = sAstragalLocation Then
                'Meeting Rail
                sPanelSticking = "Interior Meeting Stile"
            End If

        End If

        ' Both widths start at 0. A part without a width instruction therefore falls into the
        ' smallest <= bucket of each width cascade, while the exact-width tables give no match.
        dbOverallStileRailWidth = 0.0#
        dbOverallStileRailInsideProbeDim = 0.0#


        ' Scans the part's instructions for the first overall width and stops there. A part
        ' carrying both an outer and an intermediate width keeps whichever instruction comes
        ' first.
        For Each oStileRailPartInst As MultilevelBomInstruction In oStileRailPart.Instructions
            Select Case oStileRailPartInst.Name
                Case "Overall Rail Width", "Overall Stile Width"
                    ' CSng throws on text that is not a number, so a malformed width instruction
                    ' ends the method with an exception.
                    dbOverallStileRailWidth = CSng(oStileRailPartInst.Value)
                    ' Outer stiles and rails have sticking on one edge. For example, a width of
                    ' 4.53125 with a sticking width of 0.5 gives 4.03125.
                    dbOverallStileRailInsideProbeDim = dbOverallStileRailWidth - dblPanelStickingWidth
                    Exit For

                Case "Overall Intermediate Rail Width", "Overall Intermediate Stile Width"
                    dbOverallStileRailWidth = CSng(oStileRailPartInst.Value)
                    ' Intermediates have sticking on both edges. The same 4.53125 width with 0.5
                    ' sticking gives 3.53125.
                    dbOverallStileRailInsideProbeDim = dbOverallStileRailWidth - (dblPanelStickingWidth * 2.0F)
                    Exit For

            End Select

        Next oStileRailPartInst

        'Set Construction
        sRailStileWoodConstr = sSashMaterial

        'Is The Sash a Craftsman Door.
        If sModel = "Craftsman" Then
            ' Model Craftsman takes precedence over the material, so a Craftsman unit uses the
            ' Craftsman tables even when the material is Wood or Extruded.
            sRailStileWoodConstr = "Craftsman"

        ElseIf sSashMaterial = "Wood" And Not (sPanelStyle = "Full Lite" Or sPanelStyle = "" Or sSashConstruction.Contains("Fixed") Or sPanelStyle = "1 Lite Over 1 Lite" And sSashConstruction = "") Then
            sRailStileWoodConstr = "Wood Raised Panel"
        End If

        ' Rails look up by construction and thickness. Stiles look up first by the sticking type
        ' derived above. Intermediates look up by construction. Anything else is tried as an
        ' infill panel.
        Select Case sPartDescription
            ' For top rails, Wood and Wood Raised Panel use identical sticking-style tables.
            ' Extruded uses width cascades, and Craftsman uses the Craftsman-doors flag.
            Case "Head Rail", "Top Rail"
                Select Case sRailStileWoodConstr

                    ' An empty sticking style is treated as Beveled Sticking. Any other style, or
                    ' any thickness other than the two listed, sets nothing and ends as 9999.
                    Case "Wood"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                Select Case sPanelStickingType
                                    Case "", "Beveled Sticking"
                                        sPartProfile = "1609"
                                    Case "Ovolo Sticking"
                                        sPartProfile = "6485"
                                    Case "Square Sticking"
                                        sPartProfile = "6484"
                                End Select
                            Case "2 1/4"""
                                Select Case sPanelStickingType
                                    Case "", "Beveled Sticking"
                                        sPartProfile = "1541"
                                    Case "Ovolo Sticking"
                                        sPartProfile = "6479"
                                    Case "Square Sticking"
                                        sPartProfile = "6478"
                                End Select
                        End Select

                    ' Extruded rails use one of three width cascades: standard, multi-slide full
                    ' glass, or folding full glass. If both full-glass flags were set, the
                    ' multi-slide cascade wins because it is tested first.
                    Case "Extruded"

                        Select Case sPanelWidth

                            Case "1 3/4"""
                                ' Upper limits are checked in order, so the first limit not below
                                ' the width wins. A width of 5.0 passes 3.125 and 4.53125 and
                                ' gives 1602. Widths over 12.625 set nothing and end as 9999.
                                If Not bFullGlass And Not bFoldingFullGlass Then
                                    If dbOverallStileRailWidth <= 3.125 Then
                                        sPartProfile = "1987"
                                    ElseIf dbOverallStileRailWidth <= 4.53125 Then
                                        sPartProfile = "1616"
                                    ElseIf dbOverallStileRailWidth <= 6.0# Then
                                        sPartProfile = "1602"
                                    ElseIf dbOverallStileRailWidth <= 7.5625 Then
                                        sPartProfile = "1622"
                                    ElseIf dbOverallStileRailWidth <= 12.625 Then
                                        sPartProfile = "1400"
                                    End If
                                ElseIf bFullGlass Then
                                    ' Multi-slide full-glass limits are 3.125, 5.125 and 10.125. A
                                    ' wider rail gets no profile.
                                    If dbOverallStileRailWidth <= 3.125 Then
                                        sPartProfile = "6514"
                                    ElseIf dbOverallStileRailWidth <= 5.125 Then
                                        sPartProfile = "6526"
                                    ElseIf dbOverallStileRailWidth <= 10.125 Then
                                        sPartProfile = "6534"
                                    End If
                                ElseIf bFoldingFullGlass Then
                                    ' Folding full glass shares the middle profile with the
                                    ' multi-slide cascade, but its top limit is 10.625 instead of
                                    ' 10.125.
                                    If dbOverallStileRailWidth <= 3.125 Then
                                        sPartProfile = "6701"
                                    ElseIf dbOverallStileRailWidth <= 5.125 Then
                                        sPartProfile = "6526"
                                    ElseIf dbOverallStileRailWidth <= 10.625 Then
                                        sPartProfile = "6696"
                                    End If
                                End If
                            ' At 2 1/4 the second limit is 4.625 rather than 4.53125. A 4.6 rail
                            ' therefore gives 1709 here but 1602 at 1 3/4.
                            Case "2 1/4"""
                                If Not bFullGlass And Not bFoldingFullGlass Then
                                    If dbOverallStileRailWidth <= 3.125 Then
                                        sPartProfile = "6515"
                                    ElseIf dbOverallStileRailWidth <= 4.625 Then
                                        sPartProfile = "1709"
                                    ElseIf dbOverallStileRailWidth <= 6.0# Then
                                        sPartProfile = "1665"
                                    ElseIf dbOverallStileRailWidth <= 7.5625 Then
                                        sPartProfile = "1708"
                                    ElseIf dbOverallStileRailWidth <= 12.625 Then
                                        sPartProfile = "1567"
                                    End If
                                ElseIf bFullGlass Then
                                    If dbOverallStileRailWidth <= 3.125 Then
                                        sPartProfile = "6655"
                                    ElseIf dbOverallStileRailWidth <= 5.125 Then
                                        sPartProfile = "6656"
                                    ElseIf dbOverallStileRailWidth <= 10.125 Then
                                        sPartProfile = "6657"
                                    End If
                                ElseIf bFoldingFullGlass Then
                                    ' Folding full-glass 2 1/4 rails move the middle limit up to
                                    ' 5.625.
                                    If dbOverallStileRailWidth <= 3.125 Then
                                        sPartProfile = "6704"
                                    ElseIf dbOverallStileRailWidth <= 5.625 Then
                                        sPartProfile = "6708"
                                    ElseIf dbOverallStileRailWidth <= 10.625 Then
                                        sPartProfile = "6712"
                                    End If
                                End If

                        End Select

                    ' Wood Raised Panel rails reuse exactly the Wood rail profiles. The
                    ' distinction matters for stiles, intermediates and infill panels.
                    Case "Wood Raised Panel"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                Select Case sPanelStickingType
                                    Case "", "Beveled Sticking"
                                        sPartProfile = "1609"
                                    Case "Ovolo Sticking"
                                        sPartProfile = "6485"
                                    Case "Square Sticking"
                                        sPartProfile = "6484"
                                End Select
                            Case "2 1/4"""
                                Select Case sPanelStickingType
                                    Case "", "Beveled Sticking"
                                        sPartProfile = "1541"
                                    Case "Ovolo Sticking"
                                        sPartProfile = "6479"
                                    Case "Square Sticking"
                                        sPartProfile = "6478"
                                End Select
                        End Select
                    ' Craftsman top rails ignore sticking style and width. Only the thickness and
                    ' the Craftsman-doors flag choose between the profiles.
                    Case "Craftsman"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                If Not bCraftsmanDoors Then
                                    sPartProfile = "1855"
                                ElseIf bCraftsmanDoors Then
                                    sPartProfile = "1829"
                                End If
                            Case "2 1/4"""
                                If Not bCraftsmanDoors Then
                                    sPartProfile = "1929"
                                ElseIf bCraftsmanDoors Then
                                    sPartProfile = "1928"
                                End If
                        End Select
                End Select

            ' Bottom rails repeat the top-rail structure with their own wood profiles. For
            ' Extruded, the only difference is that the second width bucket splits on multi-slide.
            Case "Sill Rail", "Bottom Rail"
                Select Case sRailStileWoodConstr

                    Case "Wood"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                Select Case sPanelStickingType
                                    Case "", "Beveled Sticking"
                                        sPartProfile = "1627"
                                    Case "Ovolo Sticking"
                                        sPartProfile = "6487"
                                    Case "Square Sticking"
                                        sPartProfile = "6486"
                                End Select
                            Case "2 1/4"""
                                Select Case sPanelStickingType
                                    Case "", "Beveled Sticking"
                                        sPartProfile = "1538"
                                    Case "Ovolo Sticking"
                                        sPartProfile = "6477"
                                    Case "Square Sticking"
                                        sPartProfile = "6476"
                                End Select
                        End Select

                    Case "Extruded"

                        Select Case sPanelWidth

                            Case "1 3/4"""
                                If Not bFullGlass And Not bFoldingFullGlass Then
                                    If dbOverallStileRailWidth <= 3.125 Then
                                        sPartProfile = "1987"
                                    ElseIf dbOverallStileRailWidth <= 4.53125 Then
                                        ' Between 3.125 and 4.53125, a multi-slide unit gets its
                                        ' own bottom rail profile and every other unit gets the
                                        ' alternative. The 2 1/4 table does the same up to 4.625.
                                        If bMulti Then
                                            sPartProfile = "6855"
                                        Else
                                            sPartProfile = "6860"
                                        End If
                                    ElseIf dbOverallStileRailWidth <= 6.0# Then
                                        sPartProfile = "1602"
                                    ElseIf dbOverallStileRailWidth <= 7.5625 Then
                                        sPartProfile = "1622"
                                    ElseIf dbOverallStileRailWidth <= 12.625 Then
                                        sPartProfile = "1400"
                                    End If
                                ElseIf bFullGlass Then
                                    If dbOverallStileRailWidth <= 3.125 Then
                                        sPartProfile = "6514"
                                    ElseIf dbOverallStileRailWidth <= 5.125 Then
                                        sPartProfile = "6526"
                                    ElseIf dbOverallStileRailWidth <= 10.125 Then
                                        sPartProfile = "6534"
                                    End If
                                ElseIf bFoldingFullGlass Then
                                    If dbOverallStileRailWidth <= 3.125 Then
                                        sPartProfile = "6701"
                                    ElseIf dbOverallStileRailWidth <= 5.125 Then
                                        sPartProfile = "6526"
                                    ElseIf dbOverallStileRailWidth <= 10.625 Then
                                        sPartProfile = "6696"
                                    End If
                                End If
                            Case "2 1/4"""
                                If Not bFullGlass And Not bFoldingFullGlass Then
                                    If dbOverallStileRailWidth <= 3.125 Then
                                        sPartProfile = "6515"
                                    ElseIf dbOverallStileRailWidth <= 4.625 Then
                                        If bMulti Then
                                            sPartProfile = "6856"
                                        Else
                                            sPartProfile = "6861"
                                        End If
                                    ElseIf dbOverallStileRailWidth <= 6.0# Then
                                        sPartProfile = "1665"
                                    ElseIf dbOverallStileRailWidth <= 7.5625 Then
                                        sPartProfile = "1708"
                                    ElseIf dbOverallStileRailWidth <= 12.625 Then
                                        sPartProfile = "1567"
                                    End If
                                ElseIf bFullGlass Then
                                    If dbOverallStileRailWidth <= 3.125 Then
                                        sPartProfile = "6655"
                                    ElseIf dbOverallStileRailWidth <= 5.125 Then
                                        sPartProfile = "6656"
                                    ElseIf dbOverallStileRailWidth <= 10.125 Then
                                        sPartProfile = "6657"
                                    End If
                                ElseIf bFoldingFullGlass Then
                                    If dbOverallStileRailWidth <= 3.125 Then
                                        sPartProfile = "6704"
                                    ElseIf dbOverallStileRailWidth <= 5.625 Then
                                        sPartProfile = "6708"
                                    ElseIf dbOverallStileRailWidth <= 10.625 Then
                                        sPartProfile = "6712"
                                    End If
                                End If

                        End Select

                    Case "Wood Raised Panel"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                Select Case sPanelStickingType
                                    Case "", "Beveled Sticking"
                                        sPartProfile = "1627"
                                    Case "Ovolo Sticking"
                                        sPartProfile = "6487"
                                    Case "Square Sticking"
                                        sPartProfile = "6486"
                                End Select
                            Case "2 1/4"""
                                Select Case sPanelStickingType
                                    Case "", "Beveled Sticking"
                                        sPartProfile = "1538"
                                    Case "Ovolo Sticking"
                                        sPartProfile = "6477"
                                    Case "Square Sticking"
                                        sPartProfile = "6476"
                                End Select
                        End Select
                    ' Craftsman bottom rails have one profile per thickness and ignore the
                    ' Craftsman-doors flag.
                    Case "Craftsman"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                sPartProfile = "1896"
                            Case "2 1/4"""
                                sPartProfile = "1920"
                        End Select
                End Select

            ' Stiles use the sticking type worked out in the folding or multi-slide rules. The
            ' thickness and construction then pick the profile.
            Case "Left Stile", "Right Stile"
                ' A single-panel unit that is not multi-slide and has single point hardware always
                ' uses Hinged-w/Kerfs. This replaces whatever the folding rules chose, including
                ' N/A on other product types.
                If Not bMulti And iNumberOfPanelsWide = 1.0# And sSashDoorHardware.Contains("Single Point") Then
                    sPanelSticking = "Hinged-w/Kerfs"
                End If

                ' Sticking values outside this list, such as N/A, set nothing and end as 9999.
                Select Case sPanelSticking

                    ' Hinged-w/Kerfs and Hinged-Flushbolts give the same profiles in every branch
                    ' except Craftsman, where kerfed stiles use 1838 and 1937.
                    Case "Hinged-w/Kerfs"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Wood"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1972"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "7516"
                                            Case "Square Sticking"
                                                sPartProfile = "7517"
                                        End Select
                                    Case "Extruded"
                                        ' Outside folding full glass, extruded stiles have two
                                        ' sizes split at 3.125 with no upper limit. Folding full
                                        ' glass has two limits and nothing above 5.125.
                                        If Not bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "1988"
                                            Else
                                                sPartProfile = "1974"
                                            End If
                                        ElseIf bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6700"
                                            ElseIf dbOverallStileRailWidth <= 5.125 Then
                                                sPartProfile = "6694"
                                            End If
                                        End If
                                    Case "Craftsman"
                                        sPartProfile = "1838"
                                    Case "Wood Raised Panel"
                                        sPartProfile = "1650"
                                End Select
                            Case "2 1/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Wood"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1540"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "7504"
                                            Case "Square Sticking"
                                                sPartProfile = "7505"
                                        End Select
                                    Case "Extruded"
                                        If Not bFoldingFullGlass Then
                                            ' At 2 1/4, a non-folding extruded stile needs an
                                            ' exact width match. These values are multiples of
                                            ' 1/64 and are held exactly by Single, so 2.828125
                                            ' read from the instruction matches. A width such as
                                            ' 2.83 sets an empty string and ends as 9999.
                                            If dbOverallStileRailWidth = 2.828125 Then
                                                sPartProfile = "6516"
                                            ElseIf dbOverallStileRailWidth = 4.53125 Then
                                                sPartProfile = "1976"
                                            ElseIf dbOverallStileRailWidth = 6.0 Then
                                                sPartProfile = "6991"
                                            Else
                                                sPartProfile = ""
                                            End If
                                        ElseIf bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6703"
                                            ElseIf dbOverallStileRailWidth <= 5.625 Then
                                                sPartProfile = "6707"
                                            End If
                                        End If
                                    Case "Craftsman"
                                        sPartProfile = "1937"
                                    ' At 2 1/4, Wood Raised Panel stiles use the top-rail sticking
                                    ' table in every folding sticking type. At 1 3/4 they use
                                    ' 1650.
                                    Case "Wood Raised Panel"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1541"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "6479"
                                            Case "Square Sticking"
                                                sPartProfile = "6478"
                                        End Select
                                End Select
                        End Select
                    ' Hinged-No Kerfs reuses the top-rail wood tables and the first two extruded
                    ' rail sizes. Outside folding full glass it has no upper width limit.
                    Case "Hinged-No Kerfs"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Wood"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1609"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "6485"
                                            Case "Square Sticking"
                                                sPartProfile = "6484"
                                        End Select
                                    Case "Extruded"
                                        If Not bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "1987"
                                            Else
                                                sPartProfile = "1616"
                                            End If
                                        ElseIf bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6701"
                                            ElseIf dbOverallStileRailWidth <= 5.125 Then
                                                sPartProfile = "6526"
                                            End If
                                        End If
                                    Case "Craftsman"
                                        sPartProfile = "1838"
                                    Case "Wood Raised Panel"
                                        sPartProfile = "1650"
                                End Select
                            Case "2 1/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Wood"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1541"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "6479"
                                            Case "Square Sticking"
                                                sPartProfile = "6478"
                                        End Select
                                    Case "Extruded"
                                        If Not bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6515"
                                            Else
                                                sPartProfile = "1709"
                                            End If
                                        ElseIf bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6704"
                                            ElseIf dbOverallStileRailWidth <= 5.625 Then
                                                sPartProfile = "6708"
                                            End If
                                        End If
                                    Case "Craftsman"
                                        sPartProfile = "1937"
                                    Case "Wood Raised Panel"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1541"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "6479"
                                            Case "Square Sticking"
                                                sPartProfile = "6478"
                                        End Select
                                End Select
                        End Select
                    ' Same as Hinged-w/Kerfs apart from the Craftsman profiles.
                    Case "Hinged-Flushbolts"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Wood"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1972"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "7516"
                                            Case "Square Sticking"
                                                sPartProfile = "7517"
                                        End Select
                                    Case "Extruded"
                                        If Not bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "1988"
                                            Else
                                                sPartProfile = "1974"
                                            End If
                                        ElseIf bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6700"
                                            ElseIf dbOverallStileRailWidth <= 5.125 Then
                                                sPartProfile = "6694"
                                            End If
                                        End If
                                    ' Craftsman flush-bolt stiles use 1837 rather than the kerfed
                                    ' 1838.
                                    Case "Craftsman"
                                        sPartProfile = "1837"
                                    Case "Wood Raised Panel"
                                        sPartProfile = "1650"
                                End Select
                            Case "2 1/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Wood"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1540"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "7504"
                                            Case "Square Sticking"
                                                sPartProfile = "7505"
                                        End Select
                                    Case "Extruded"
                                        If Not bFoldingFullGlass Then
                                            If dbOverallStileRailWidth = 2.828125 Then
                                                sPartProfile = "6516"
                                            ElseIf dbOverallStileRailWidth = 4.53125 Then
                                                sPartProfile = "1976"
                                            ElseIf dbOverallStileRailWidth = 6.0 Then
                                                sPartProfile = "6991"
                                            Else
                                                sPartProfile = ""
                                            End If
                                        ElseIf bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6703"
                                            ElseIf dbOverallStileRailWidth <= 5.625 Then
                                                sPartProfile = "6707"
                                            End If
                                        End If
                                    Case "Craftsman"
                                        sPartProfile = "1936"
                                    Case "Wood Raised Panel"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1541"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "6479"
                                            Case "Square Sticking"
                                                sPartProfile = "6478"
                                        End Select
                                End Select
                        End Select

                    ' Shoot-bolt hinged stiles have their own wood and extruded profiles. They
                    ' share the Craftsman and Wood Raised Panel profiles with the flush-bolt type.
                    Case "Hinged-Shootbolts"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Wood"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1552"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "7512"
                                            Case "Square Sticking"
                                                sPartProfile = "7513"
                                        End Select
                                    Case "Extruded"
                                        If Not bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "1989"
                                            Else
                                                sPartProfile = "1553"
                                            End If
                                        ElseIf bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6699"
                                            ElseIf dbOverallStileRailWidth <= 5.125 Then
                                                sPartProfile = "6695"
                                            End If
                                        End If
                                    Case "Craftsman"
                                        sPartProfile = "1837"
                                    Case "Wood Raised Panel"
                                        sPartProfile = "1650"
                                End Select
                            Case "2 1/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Wood"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1545"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "7506"
                                            Case "Square Sticking"
                                                sPartProfile = "7507"
                                        End Select
                                    Case "Extruded"
                                        If Not bFoldingFullGlass Then
                                            ' Only 2.828125 and 4.53125 match exactly here. A 6.0
                                            ' stile ends as 9999, although the kerfed and
                                            ' flush-bolt tables accept that width.
                                            If dbOverallStileRailWidth = 2.828125 Then
                                                sPartProfile = "6517"
                                            ElseIf dbOverallStileRailWidth = 4.53125 Then
                                                sPartProfile = "1547"
                                            Else
                                                sPartProfile = ""
                                            End If
                                        ElseIf bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6705"
                                            ElseIf dbOverallStileRailWidth <= 5.125 Then
                                                sPartProfile = "6709"
                                            End If
                                        End If
                                    Case "Craftsman"
                                        sPartProfile = "1936"
                                    Case "Wood Raised Panel"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1541"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "6479"
                                            Case "Square Sticking"
                                                sPartProfile = "6478"
                                        End Select
                                End Select
                        End Select

                    ' At 1 3/4, Secondary stiles share their extruded and folding full-glass
                    ' profiles with Primary Single-Point.
                    Case "Secondary"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Wood"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1648"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "6491"
                                            Case "Square Sticking"
                                                sPartProfile = "6490"
                                        End Select
                                    Case "Extruded"
                                        If Not bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "1992"
                                            Else
                                                sPartProfile = "1761"
                                            End If
                                        ElseIf bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6697"
                                            ElseIf dbOverallStileRailWidth <= 5.125 Then
                                                sPartProfile = "6693"
                                            End If
                                        End If
                                    Case "Craftsman"
                                        sPartProfile = "1837"
                                    Case "Wood Raised Panel"
                                        sPartProfile = "1650"
                                End Select
                            Case "2 1/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Wood"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1542"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "6481"
                                            Case "Square Sticking"
                                                sPartProfile = "6480"
                                        End Select
                                    Case "Extruded"
                                        If Not bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6519"
                                            Else
                                                sPartProfile = "1711"
                                            End If
                                        ElseIf bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6702"
                                            ElseIf dbOverallStileRailWidth <= 5.125 Then
                                                sPartProfile = "6711"
                                            End If
                                        End If
                                    Case "Craftsman"
                                        sPartProfile = "1936"
                                    Case "Wood Raised Panel"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1541"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "6479"
                                            Case "Square Sticking"
                                                sPartProfile = "6478"
                                        End Select
                                End Select
                        End Select

                    ' Secondary-Shootbolts keep the folding full-glass limits at 3.125 and 5.125
                    ' for both thicknesses.
                    Case "Secondary-Shootbolts"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Wood"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1550"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "7510"
                                            Case "Square Sticking"
                                                sPartProfile = "7511"
                                        End Select
                                    Case "Extruded"
                                        If Not bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "1990"
                                            Else
                                                sPartProfile = "1551"
                                            End If
                                        ElseIf bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6671"
                                            ElseIf dbOverallStileRailWidth <= 5.125 Then
                                                sPartProfile = "6695"
                                            End If
                                        End If
                                    Case "Craftsman"
                                        sPartProfile = "1837"
                                    Case "Wood Raised Panel"
                                        sPartProfile = "1650"
                                End Select
                            Case "2 1/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Wood"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1546"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "7508"
                                            Case "Square Sticking"
                                                sPartProfile = "7509"
                                        End Select
                                    Case "Extruded"
                                        If Not bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6518"
                                            Else
                                                sPartProfile = "1548"
                                            End If
                                        ElseIf bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6672"
                                            ElseIf dbOverallStileRailWidth <= 5.125 Then
                                                sPartProfile = "6709"
                                            End If
                                        End If
                                    Case "Craftsman"
                                        sPartProfile = "1936"
                                    Case "Wood Raised Panel"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1541"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "6479"
                                            Case "Square Sticking"
                                                sPartProfile = "6478"
                                        End Select
                                End Select
                        End Select

                    ' Craftsman here uses 1837 at 1 3/4 and 1936 at 2 1/4. The flush-bolt,
                    ' shoot-bolt, secondary and primary types all share these.
                    Case "Primary Multi-Point"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Wood"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1973"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "7518"
                                            Case "Square Sticking"
                                                sPartProfile = "7519"
                                        End Select
                                    Case "Extruded"
                                        If Not bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "1991"
                                            Else
                                                sPartProfile = "1975"
                                            End If
                                        ElseIf bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6698"
                                            ElseIf dbOverallStileRailWidth <= 5.125 Then
                                                sPartProfile = "6690"
                                            End If
                                        End If
                                    Case "Craftsman"
                                        sPartProfile = "1837"
                                    Case "Wood Raised Panel"
                                        sPartProfile = "1650"
                                End Select
                            Case "2 1/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Wood"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1554"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "7514"
                                            Case "Square Sticking"
                                                sPartProfile = "7515"
                                        End Select
                                    Case "Extruded"
                                        If Not bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6520"
                                            Else
                                                sPartProfile = "1977"
                                            End If
                                        ElseIf bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6706"
                                            ElseIf dbOverallStileRailWidth <= 5.125 Then
                                                sPartProfile = "6710"
                                            End If
                                        End If
                                    Case "Craftsman"
                                        sPartProfile = "1936"
                                    Case "Wood Raised Panel"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1541"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "6479"
                                            Case "Square Sticking"
                                                sPartProfile = "6478"
                                        End Select
                                End Select
                        End Select

                    ' This table is reached by lock stiles with single point or custom lock
                    ' hardware, and by the hardware fallbacks in the folding lock-stile rules.
                    Case "Primary Single-Point"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Wood"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1994"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "7520"
                                            Case "Square Sticking"
                                                sPartProfile = "7521"
                                        End Select
                                    Case "Extruded"
                                        If Not bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "1992"
                                            Else
                                                sPartProfile = "1761"
                                            End If
                                        ElseIf bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6697"
                                            ElseIf dbOverallStileRailWidth <= 5.125 Then
                                                sPartProfile = "6693"
                                            End If
                                        End If
                                    Case "Craftsman"
                                        sPartProfile = "1837"
                                    Case "Wood Raised Panel"
                                        sPartProfile = "1650"
                                End Select
                            Case "2 1/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Wood"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "6512"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "7522"
                                            Case "Square Sticking"
                                                sPartProfile = "7523"
                                        End Select
                                    Case "Extruded"
                                        If Not bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6518"
                                            Else
                                                sPartProfile = "1711"
                                            End If
                                        ElseIf bFoldingFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6705"
                                            ElseIf dbOverallStileRailWidth <= 5.125 Then
                                                sPartProfile = "6709"
                                            End If
                                        End If
                                    Case "Craftsman"
                                        sPartProfile = "1936"
                                    Case "Wood Raised Panel"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1541"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "6479"
                                            Case "Square Sticking"
                                                sPartProfile = "6478"
                                        End Select
                                End Select
                        End Select

                    ' The three sliding sticking types have only Extruded and Wood entries.
                    ' Craftsman and Wood Raised Panel stiles on multi-slide units get no profile
                    ' and end as 9999. Interior meeting stiles reuse the extruded top-rail
                    ' cascades and the top-rail wood tables.
                    Case "Interior Meeting Stile"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Extruded"
                                        ' Only the multi-slide full-glass flag is tested here,
                                        ' because folding stiles never receive the sliding
                                        ' sticking types. Its limits are 3.03125 and 5.03125,
                                        ' slightly below the rail limits.
                                        If Not bFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "1987"
                                            ElseIf dbOverallStileRailWidth <= 4.53125 Then
                                                sPartProfile = "1616"
                                            ElseIf dbOverallStileRailWidth <= 6.0# Then
                                                sPartProfile = "1602"
                                            ElseIf dbOverallStileRailWidth <= 7.5625 Then
                                                sPartProfile = "1622"
                                            ElseIf dbOverallStileRailWidth <= 12.625 Then
                                                sPartProfile = "1400"
                                            End If
                                        ElseIf bFullGlass Then
                                            If dbOverallStileRailWidth <= 3.03125 Then
                                                sPartProfile = "6514"
                                            ElseIf dbOverallStileRailWidth <= 5.03125 Then
                                                sPartProfile = "6532"
                                            End If
                                        End If
                                    Case "Wood"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1609"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "6485"
                                            Case "Square Sticking"
                                                sPartProfile = "6484"
                                        End Select
                                End Select
                            Case "2 1/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Extruded"
                                        If Not bFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6515"
                                            ElseIf dbOverallStileRailWidth <= 4.625 Then
                                                sPartProfile = "1709"
                                            ElseIf dbOverallStileRailWidth <= 6.0# Then
                                                sPartProfile = "1665"
                                            ElseIf dbOverallStileRailWidth <= 7.5625 Then
                                                sPartProfile = "1708"
                                            ElseIf dbOverallStileRailWidth <= 12.625 Then
                                                sPartProfile = "1567"
                                            End If
                                        ElseIf bFullGlass Then
                                            If dbOverallStileRailWidth <= 3.03125 Then
                                                sPartProfile = "6655"
                                            ElseIf dbOverallStileRailWidth <= 5.03125 Then
                                                sPartProfile = "6656"
                                            End If
                                        End If
                                    Case "Wood"
                                        Select Case sPanelStickingType
                                            Case "", "Beveled Sticking"
                                                sPartProfile = "1541"
                                            Case "Ovolo Sticking"
                                                sPartProfile = "6479"
                                            Case "Square Sticking"
                                                sPartProfile = "6478"
                                        End Select
                                End Select
                        End Select

                    ' Exterior meeting stiles have three extruded sizes up to 6.0, and one wood
                    ' profile per thickness whatever the sticking style.
                    Case "Exterior Meeting Stile"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Extruded"
                                        If Not bFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6606"
                                            ElseIf dbOverallStileRailWidth <= 4.625 Then
                                                sPartProfile = "6607"
                                            ElseIf dbOverallStileRailWidth <= 6.0# Then
                                                sPartProfile = "6605"
                                            End If
                                        ElseIf bFullGlass Then
                                            ' Full-glass meeting and lock stiles use the 3.03125
                                            ' and 5.03125 limits. Wider ones get no profile.
                                            If dbOverallStileRailWidth <= 3.03125 Then
                                                sPartProfile = "6645"
                                            ElseIf dbOverallStileRailWidth <= 5.03125 Then
                                                sPartProfile = "6647"
                                            End If
                                        End If
                                    Case "Wood"
                                        sPartProfile = "6639"
                                End Select
                            Case "2 1/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Extruded"
                                        If Not bFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6610"
                                            ElseIf dbOverallStileRailWidth <= 4.625 Then
                                                sPartProfile = "6608"
                                            ElseIf dbOverallStileRailWidth <= 6.0# Then
                                                sPartProfile = "6611"
                                            End If
                                        ElseIf bFullGlass Then
                                            If dbOverallStileRailWidth <= 3.03125 Then
                                                sPartProfile = "6649"
                                            ElseIf dbOverallStileRailWidth <= 5.03125 Then
                                                sPartProfile = "6654"
                                            End If
                                        End If
                                    Case "Wood"
                                        sPartProfile = "6642"
                                End Select
                        End Select

                    ' Lock stiles use the same size limits as exterior meeting stiles, with their
                    ' own profiles.
                    Case "Lock Stile"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Extruded"
                                        If Not bFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6617"
                                            ElseIf dbOverallStileRailWidth <= 4.625 Then
                                                sPartProfile = "6613"
                                            ElseIf dbOverallStileRailWidth <= 6.0# Then
                                                sPartProfile = "6618"
                                            End If
                                        ElseIf bFullGlass Then
                                            If dbOverallStileRailWidth <= 3.03125 Then
                                                sPartProfile = "6644"
                                            ElseIf dbOverallStileRailWidth <= 5.03125 Then
                                                sPartProfile = "6646"
                                            End If
                                        End If
                                    Case "Wood"
                                        sPartProfile = "6628"
                                End Select
                            Case "2 1/4"""
                                Select Case sRailStileWoodConstr
                                    Case "Extruded"
                                        If Not bFullGlass Then
                                            If dbOverallStileRailWidth <= 3.125 Then
                                                sPartProfile = "6615"
                                            ElseIf dbOverallStileRailWidth <= 4.625 Then
                                                sPartProfile = "6614"
                                            ElseIf dbOverallStileRailWidth <= 6.0# Then
                                                sPartProfile = "6616"
                                            End If
                                        ElseIf bFullGlass Then
                                            If dbOverallStileRailWidth <= 3.03125 Then
                                                sPartProfile = "6648"
                                            ElseIf dbOverallStileRailWidth <= 5.03125 Then
                                                sPartProfile = "6653"
                                            End If
                                        End If
                                    Case "Wood"
                                        sPartProfile = "6636"
                                End Select
                        End Select
                End Select

            ' Up to four numbered intermediate rails and stiles share one table, which ignores
            ' sticking style and width. Any other number falls to the infill branch and ends as
            ' 9999.
            Case "Intermediate Rail 1", "Intermediate Stile 1", "Intermediate Rail 2", "Intermediate Stile 2", "Intermediate Rail 3", "Intermediate Stile 3", "Intermediate Rail 4", "Intermediate Stile 4"
                'intermediate stile
                Select Case sRailStileWoodConstr
                    Case "Wood"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                sPartProfile = "1593"
                            Case "2 1/4"""
                                sPartProfile = "1721"
                        End Select
                    Case "Extruded"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                sPartProfile = "1600"
                            Case "2 1/4"""
                                sPartProfile = "1562"
                        End Select
                    Case "Wood Raised Panel"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                sPartProfile = "1595"
                            Case "2 1/4"""
                                sPartProfile = "1726"
                        End Select
                    Case "Craftsman"
                        Select Case sPanelWidth
                            Case "1 3/4"""
                                ' In Craftsman, Intermediate Stile 1 always gets the
                                ' Craftsman-doors profile, whatever the panel style.
                                If Not bCraftsmanDoors And Not sPartDescription = "Intermediate Stile 1" Then
                                    sPartProfile = "1827"
                                ElseIf bCraftsmanDoors Or sPartDescription = "Intermediate Stile 1" Then
                                    sPartProfile = "1825"
                                End If
                            Case "2 1/4"""
                                If Not bCraftsmanDoors And Not sPartDescription = "Intermediate Stile 1" Then
                                    sPartProfile = "1934"
                                ElseIf bCraftsmanDoors Or sPartDescription = "Intermediate Stile 1" Then
                                    sPartProfile = "1935"
                                End If
                        End Select
                End Select

            ' Any other description is treated as an infill panel when it contains Wood Panel,
            ' Flat Panel or Raised Panel. Other descriptions set nothing.
            Case Else

                If sPartDescription.Contains("Wood Panel") Or sPartDescription.Contains("Flat Panel") Or sPartDescription.Contains("Raised Panel") Then
                    Select Case sRailStileWoodConstr
                        Case "Wood Raised Panel", "Wood"
                            ' 9999 is set first, so a panel that matches no finer rule still has a
                            ' value. Only a raised profile with No Grooves gets a profile for its
                            ' thickness.
                            sPartProfile = "9999"
                            ' Contains is a case-sensitive search, so only profile answers
                            ' containing Raised with that capital match.
                            If sPanelProf.Contains("Raised") And sPanelGroove = "No Grooves" Then
                                Select Case sPanelWidth
                                    Case "1 3/4"""
                                        sPartProfile = "1678"
                                    Case "2 1/4"""
                                        sPartProfile = "1730"
                                End Select
                            End If
                        ' Craftsman panels are chosen by exact pairs of panel profile and groove.
                        ' Any other pair keeps 9999.
                        Case "Craftsman"
                            sPartProfile = "9999"
                            Select Case sPanelProf
                                Case "1 1/4"" Hip Raised Panel (Type 1)"
                                    Select Case sPanelGroove
                                        Case "No Grooves"
                                            sPartProfile = "1843"
                                        Case "Beaded Groove (Exterior and Interior)"
                                            sPartProfile = "1845"
                                    End Select
                                Case "1 3/4"" Hip Raised Panel (Type 10)"
                                    Select Case sPanelGroove
                                        Case "No Grooves"
                                            sPartProfile = "1965"
                                        Case "Beaded Groove (Exterior and Interior)"
                                            sPartProfile = "1967"
                                    End Select
                            End Select
                        ' Full-glass extruded units, multi-slide or folding, pick a raised panel
                        ' by thickness and a flat panel by glazing. Other extruded units get a
                        ' profile only for a raised panel with No Grooves.
                        Case "Extruded"
                            sPartProfile = "9999"
                            If bFullGlass Or bFoldingFullGlass Then
                                If sPanelProf.Contains("Raised") Then
                                    Select Case sPanelWidth
                                        Case "1 3/4"""
                                            sPartProfile = "6762"
                                        Case "2 1/4"""
                                            sPartProfile = "6679"
                                    End Select
                                ElseIf sPanelProf = "Flat" Then
                                    ' Triple glazing is tested first: the thickness answer, the
                                    ' triple-glazed helper, or Triple in the glass text. A Triple
                                    ' glass text therefore wins over a Double Glazed thickness.
                                    ' With no glass answers at all, 2 1/4 is treated as triple.
                                    If sGlassThickness = "Triple Glazed" Or bIsTripleGlazed Or sGlassType.Contains("Triple") Or (sGlassThickness = "" And sGlassType = "" And sPanelWidth = "2 1/4""") Then
                                        sPartProfile = "6761"
                                    ElseIf sGlassThickness = "Double Glazed" Or sGlassType.Contains("Insulated") Or (sGlassType.Contains("Solar") And Not bIsTripleGlazed) Or (sGlassThickness = "" And sGlassType = "" And sPanelWidth = "1 3/4""") Then
                                        sPartProfile = "6760"
                                    End If
                                End If
                            ElseIf sPanelProf.Contains("Raised") And sPanelGroove = "No Grooves" Then
                                sPartProfile = "1657"
                            End If
                    End Select
                End If
        End Select

        ' Final fallback: every path that set nothing, including the exact-width misses that
        ' assign an empty string, returns 9999, so callers never receive an empty profile.
        If sPartProfile = "" Then
            sPartProfile = "9999"
        End If

        Return sPartProfile

    End Function

#End Region
End Class
