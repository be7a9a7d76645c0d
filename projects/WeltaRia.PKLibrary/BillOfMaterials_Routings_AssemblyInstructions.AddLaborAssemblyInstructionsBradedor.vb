Imports WeltaRia
Imports TormeVex

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region "TAE Functions to Add Labor to Bradedor Assembly Data"

    ''' <summary>
    ''' Returns the assembly labor hours for the first window of a Bradedor unit, using
    ''' different title charges for the exterior door, VistaLuxe and sliding patio lines. Door
    ''' and patio units build separate sash and frame subtotals, while VistaLuxe adds straight
    ''' into the total.
    ''' </summary>
    Private Function AddLaborAssemblyInstructionsBradedor(ByVal Common As VSACommon, ByVal oAssembly As MultilevelBom) As Single

        'This procedure is specifically written to calculate the install times for Bradedor units

        'Local Variables
        Dim sProductionLine_Unit As String = "" 'The production line of the unit; Extrusions, Steel, Wood or Aluminum Clad
        Dim sSash_Species As String = "" 'Variable used to hold the species of the sash
        Dim sFrame_Species As String = "" 'Variable used to hold the species of the frame
        Dim sSash_Finish As String = "" 'Variable used to hold the exterior finish of the sash
        Dim sFrame_Finish As String = "" 'Variable used to hold the exterior finish of the frame
        Dim sGrilleApplication As String = "" 'Variable used to hold the grille application
        Dim sHinging As String = "" 'Variable used to hold the Hinging value
        Dim bIsUltra As Boolean 'Variable used to identify if the unit is an ultra
        Dim bIsTwoWideUnit As Boolean 'Variable used to identify if the unit is two wide
        Dim bIsThreeWideUnit As Boolean 'Variable used to identify if the unit is three wide
        Dim bIsFourWideUnit As Boolean 'Variable used to identify if the unit is four wide
        Dim sProductTypeValue As String = "" 'Variable used to hold the "Product Type" value for the specific assembly
        Dim iNumberOfGlassLites As Single = 0 'Variable used to determine the # of glass lites in the unit
        Dim sCasing_Jambs_Trim_ExteriorCasing As String = "" 'Variable used to write in the proper exterior casing information
        Dim sCasing_Jambs_Trim_ApplyExteriorCasing As String = "" 'Variable used to write in the proper value for the casing option
        Dim sPanelStyle As String = "" 'Variable used to hold the Panel Style from the Unit
        Dim sSashConstruction As String = "" 'Variable used to hold the Sash Construction value from the Units for the TAE process
        Dim iNumPanelsWide As Integer = 0 'Variable used to hold the number of panels for the Panel unit
        Dim iStandardMullCount As Integer = 0
        Dim iSpreadMullCount As Integer = 0
        Dim iSteelStiffenerCount As Integer = 0

        'This variable holds the total labor time
        Dim fTotalLabor As Single = 0
        Dim fTotalLabor_Sash As Single = 0
        Dim fTotalLabor_Frame As Single = 0

        sProductionLine_Unit = GetProductionLine_Units_Wood(Common.Windows(0), "Unit")
        sGrilleApplication = CSSharedFunctions.GetGrilleAppBackEndValue(Common.Windows(0).Grilleapp)

        sFrame_Finish = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Frame Finish")
        sSash_Finish = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Sash Finish")
        ' The interior finish is held in the species variables, and the later finish checks
        ' read them under that name.
        sFrame_Species = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Interior Frame Finish") 'Setting the variable to the interior finish of the Frame
        sSash_Species = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Interior Sash Finish") 'Setting the variable to the Interior Sash Finish

        ' Ultra is detected by an exact, case-sensitive match on the series name.
        bIsUltra = (Common.Windows(0).SeriesName.ToString() = "Ultra Series")
        sHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Hinging")
        bIsTwoWideUnit = CSSharedFunctions.CC_IsTwoWide(Common.Windows(0))
        bIsThreeWideUnit = CSSharedFunctions.CC_IsThreeWide(Common.Windows(0))
        bIsFourWideUnit = CSSharedFunctions.CC_IsFourWide(Common.Windows(0))
        'Setting the sProductTypeValue to the value entered into the assembly
        sProductTypeValue = GetInstructionValues(oAssembly.Instructions("Product Type"))
        iNumberOfGlassLites = Common.Windows(0).glass.Count
        sCasing_Jambs_Trim_ExteriorCasing = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
        sCasing_Jambs_Trim_ApplyExteriorCasing = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories")
        sPanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Panel Style")
        sSashConstruction = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Sash Construction")
        'Setting the number of panels wide for the Panels unit
        If Not Common.Windows(0).ParentWindowset Is Nothing AndAlso Not Common.Windows(0).ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
            iNumPanelsWide = Common.Windows(0).ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        End If
        iStandardMullCount = 0
        iSpreadMullCount = 0
        iSteelStiffenerCount = 0
        ' Mulls of type AlignedWith are not counted, and neither are options outside these
        ' three names. The same counting is repeated in
        ' AddLaborAssemblyInstructionsCapacityInfo, so the two loops must stay in step.
        For Each oMull As Mull In Common.Mulls
            With oMull
                If .MullType.ToString <> "AlignedWith" Then
                    Select Case .SelectedMullOption.BackendName
                        Case "Standard Mull"
                            iStandardMullCount = iStandardMullCount + 1
                        Case "Spread Mull"
                            iSpreadMullCount = iSpreadMullCount + 1
                        Case "Steel Stiffener"
                            iSteelStiffenerCount = iSteelStiffenerCount + 1
                    End Select
                End If
            End With
        Next
        Dim fWindowSubUnitSashGlassSectionSDL As Single = 0

        For Each oWindow As Window In Common.Windows(0).SubUnits
            With oWindow
                'Variables used to hold the qty
                Dim fANumberOfLites As Single = 0
                Dim fBNumberOfLites As Single = 0
                Dim fCNumberOfLites As Single = 0
                Dim fDNumberOfLites As Single = 0
                Dim fENumberOfLites As Single = 0
                Dim fFNumberOfLites As Single = 0
                Dim fDiamondNumberOfLites As Single = 0
                Dim fOctagonNumberOfLites As Single = 0
                ' Lite counts come from the first glass of each sub-unit only. A missing
                ' question or a negative value leaves that count at 0.
                If .glass.Count > 0 Then
                    If Not .glass(0) Is Nothing Then
                        'Setting the questions to variables
                        Dim o_ANumberOfLites As Question = .glass(0).Questions("Number of A Lites")
                        Dim o_BNumberOfLites As Question = .glass(0).Questions("Number of B Lites")
                        Dim o_CNumberOfLites As Question = .glass(0).Questions("Number of C Lites")
                        Dim o_DNumberOfLites As Question = .glass(0).Questions("Number of D Lites")
                        Dim o_ENumberOfLites As Question = .glass(0).Questions("Number of E Lites")
                        Dim o_FNumberOfLites As Question = .glass(0).Questions("Number of F Lites")
                        Dim o_DiamondNumberOfLites As Question = .glass(0).Questions("Number of Diamond Polygon Lites")
                        Dim o_OctagonNumberOfLites As Question = .glass(0).Questions("Number of Diamond Radius Lites")
                        'Check if the question exists
                        If Not o_ANumberOfLites Is Nothing Then
                            If o_ANumberOfLites.CurrentFloatValue >= 0 Then
                                fANumberOfLites = o_ANumberOfLites.CurrentFloatValue
                            End If
                        End If
                        'Check if the question exists
                        If Not o_BNumberOfLites Is Nothing Then
                            If o_BNumberOfLites.CurrentFloatValue >= 0 Then
                                fBNumberOfLites = o_BNumberOfLites.CurrentFloatValue
                            End If
                        End If
                        'Check if the question exists
                        If Not o_CNumberOfLites Is Nothing Then
                            If o_CNumberOfLites.CurrentFloatValue >= 0 Then
                                fCNumberOfLites = o_CNumberOfLites.CurrentFloatValue
                            End If
                        End If
                        'Check if the question exists
                        If Not o_DNumberOfLites Is Nothing Then
                            If o_DNumberOfLites.CurrentFloatValue >= 0 Then
                                fDNumberOfLites = o_DNumberOfLites.CurrentFloatValue
                            End If
                        End If
                        'Check if the question exists
                        If Not o_ENumberOfLites Is Nothing Then
                            If o_ENumberOfLites.CurrentFloatValue >= 0 Then
                                fENumberOfLites = o_ENumberOfLites.CurrentFloatValue
                            End If
                        End If
                        'Check if the question exists
                        If Not o_FNumberOfLites Is Nothing Then
                            If o_FNumberOfLites.CurrentFloatValue >= 0 Then
                                fFNumberOfLites = o_FNumberOfLites.CurrentFloatValue
                            End If
                        End If
                        'Check if the question exists
                        If Not o_DiamondNumberOfLites Is Nothing Then
                            If o_DiamondNumberOfLites.CurrentFloatValue >= 0 Then
                                fDiamondNumberOfLites = o_DiamondNumberOfLites.CurrentFloatValue
                            End If
                        End If
                        'Check if the question exists
                        If Not o_OctagonNumberOfLites Is Nothing Then
                            If o_OctagonNumberOfLites.CurrentFloatValue >= 0 Then
                                fOctagonNumberOfLites = o_OctagonNumberOfLites.CurrentFloatValue
                            End If
                        End If
                    End If
                End If
                'Tally up the total count
                fWindowSubUnitSashGlassSectionSDL = fANumberOfLites + fBNumberOfLites + fCNumberOfLites + fDNumberOfLites + fENumberOfLites + fFNumberOfLites + fDiamondNumberOfLites + fOctagonNumberOfLites
            End With
        Next
        fTotalLabor = 0
        ' The patio branch adds to fTotalLabor_Sash instead of assigning it, so this reset is
        ' what makes its sash total start from zero.
        fTotalLabor_Sash = 0
        fTotalLabor_Frame = 0
        ' The production line picks the rule set. Any line not named in a Case falls to Case
        ' Else and returns 0 hours.
        Select Case sProductionLine_Unit
            Case "Exterior Door Assembly"

                Dim bIsFrenchHinged As Boolean = CSSharedFunctions.CC_IsFrenchHinged(Common.Windows(0))
                Dim bIsCustomWidth As Boolean = CSSharedFunctions.CC_IsCustomWidthUnit(Common.Windows(0))
                Dim bIsCustomHeight As Boolean = CSSharedFunctions.CC_IsCustomHeightUnit(Common.Windows(0))
                Dim iNumExtraPanels As Single = iNumPanelsWide - 1
                Dim sVenting As String = CommonConstants.PK_LookupAttribute(Common.Windows(0), "159", sHinging, "Venting", "-") 'Setting the variable to the 'Venting' assembly virtual attribute for the Bradedor Line
                Dim sUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Unit Type")
                Dim sUnitOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Operation")
                Dim skeepOutsideScreen As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Hardware-Accessories", "Screen")
                Dim sGlass As String = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Glass", "Glass")
                Dim fScreensQty As Single = 0
                ' The loop body reads the unit-level sPanelStyle rather than oWindow, so the
                ' count is repeated once per sub-unit. Example: two sub-units with "6 Panels"
                ' give 12. Styles not listed add nothing.
                For Each oWindow As Window In Common.Windows(0).SubUnits
                    If sPanelStyle = "Full Panel" Or sPanelStyle = "1 Lite Over 1 Panel" Then fScreensQty = fScreensQty + 1
                    If sPanelStyle = "1 Panel Over 1 Panel" Or sPanelStyle = "1 Lite Over 2 Panels" Or sPanelStyle = "2 Lites Over 2 Panels" Then fScreensQty = fScreensQty + 2
                    If sPanelStyle = "1 Panel Over 2 Panels" Then fScreensQty = fScreensQty + 3
                    If sPanelStyle = "1 Lite Over Cross Buck Panels" Or sPanelStyle = "2 Panels Over 2 Panels" Then fScreensQty = fScreensQty + 4
                    If sPanelStyle = "6 Panels" Then fScreensQty = fScreensQty + 6
                    If sPanelStyle = "8 Panels" Then fScreensQty = fScreensQty + 8
                Next

                'Door Call Frame Labor Calculations:
                fTotalLabor_Frame = 0.877 'Labor for Title 8

                fTotalLabor_Frame = fTotalLabor_Frame + 0.058 * iNumPanelsWide 'Labor for Title 9

                fTotalLabor_Frame = fTotalLabor_Frame + 0.043 'Labor for Title 27

                ' Ultra units get title 41, and casing labor for title 119 only when casing is
                ' chosen and applied; non-Ultra units get neither.
                If bIsUltra = True Then
                    fTotalLabor_Frame = fTotalLabor_Frame + 0.133 'Labor for Title 41

                    If (sCasing_Jambs_Trim_ExteriorCasing <> "No Casing" And sCasing_Jambs_Trim_ApplyExteriorCasing = "Yes") Then fTotalLabor_Frame = fTotalLabor_Frame + 0.242 'Labor for Title 119
                End If

                fTotalLabor_Frame = fTotalLabor_Frame + iSpreadMullCount * 0.067 'Labor for Title 287

                If sUnitOperation = "Inswing" And skeepOutsideScreen <> "No Screen - No Prep" Then fTotalLabor_Frame = fTotalLabor_Frame + 0.017 'Labor for Title 293

                'Door Sash Labor Calculations:
                fTotalLabor_Sash = 0.288 'Labor for Title 7
                ' A unit that is both custom width and custom height still gets only one 0.096
                ' charge here.
                If bIsCustomWidth = True Or bIsCustomHeight = True Then fTotalLabor_Sash = fTotalLabor_Sash + 0.096 'Labor for Title 32 Note that this option price is applied on both Custom Height and Custom Width
                If bIsUltra = True Then fTotalLabor_Sash = fTotalLabor_Sash + 0.115 'Labor for Title 43
                If sGrilleApplication = "Performance Divided Lites" Then fTotalLabor_Sash = fTotalLabor_Sash + 0.217 'Labor for Title 47
                ' The interior and exterior sash values are checked separately, so a sash
                ' primed on both sides adds 0.083 twice.
                If sSash_Species = "Primed Latex" Then fTotalLabor_Sash = fTotalLabor_Sash + 0.083 'Labor for Title 49
                If sSash_Finish = "Primed Latex" Then fTotalLabor_Sash = fTotalLabor_Sash + 0.083 'Labor for Title 48
                If bIsFrenchHinged = True Then fTotalLabor_Sash = fTotalLabor_Sash + 0.017 'Labor for Title 85 Note: The option price code was for French hinging for the Bradedor doors 
                ' This line comes before the multiply at 220, so custom height labor is
                ' counted per extra panel and then again per panel wide. Example: 3 panels
                ' wide gives 2 × 0.083 × 3 = 0.498.
                If bIsCustomHeight = True Then fTotalLabor_Sash = fTotalLabor_Sash + iNumExtraPanels * 0.083 'Labor for Title 104
                If sGlass <> "" Then fTotalLabor_Sash = fTotalLabor_Sash + 0.118 'Labor for Title 110
                If sUnitType = "Sash Only" Then fTotalLabor_Sash = fTotalLabor_Sash + 0.075 'Labor for Title 122

                ' Only the titles added above this line are scaled by the panel count.
                ' Venting, extra-panel and panel-style labor below are added once for the
                ' whole unit. Example: 0.288 base with 3 panels wide gives 0.864 before those
                ' additions.
                fTotalLabor_Sash = fTotalLabor_Sash * iNumPanelsWide 'The fTotalLabor_Sash variable is now multipled by the number of panels wide because the unit is a panels unit.

                ' Venting labor is added after the multiply at 220, so it is not scaled by the
                ' panel count.
                If IsNumeric(sVenting) AndAlso sVenting > 0 Then 'Checking if the sVenting is actually zero or not
                    fTotalLabor_Sash = fTotalLabor_Sash + sVenting * 0.209 'Labor for Title 120
                    ' Sash Only units get only the title 120 venting charge, not title 172.
                    If sUnitType <> "Sash Only" Then
                        'Added in this IF because of Task Number 13737 which states that the Sash Unit should not include the amount of labor for the Venting virtual attribute
                        fTotalLabor_Sash = fTotalLabor_Sash + sVenting * 0.053 'Labor for Title 172
                    End If
                End If
                fTotalLabor_Sash = fTotalLabor_Sash + iNumExtraPanels * 0.367 'Labor for Title 199

                ' Full Lite, an empty style, or 1 Lite Over 1 Lite with no sash construction
                ' get no panel-style labor. Every other style adds 0.3925 per counted panel
                ' from titles 262 to 265.
                If sPanelStyle = "Full Lite" Or sPanelStyle = "" Or (sPanelStyle = "1 Lite Over 1 Lite" And sSashConstruction = "") Then
                Else
                    fTotalLabor_Sash = fTotalLabor_Sash + 0.0125 * fScreensQty 'Labor for Title 262
                    fTotalLabor_Sash = fTotalLabor_Sash + 0.057 * fScreensQty 'Labor for Title 263
                    fTotalLabor_Sash = fTotalLabor_Sash + 0.265 * fScreensQty 'Labor for Title 264
                    fTotalLabor_Sash = fTotalLabor_Sash + 0.058 * fScreensQty 'Labor for Title 265
                End If

                ' If the unit type is none of these three values, fTotalLabor stays 0 for the
                ' door even though the frame and sash subtotals were worked out.
                If sUnitType = "Complete Unit" Then fTotalLabor = fTotalLabor_Frame + fTotalLabor_Sash
                If sUnitType = "Frame Only" Then fTotalLabor = fTotalLabor_Frame
                If sUnitType = "Sash Only" Then fTotalLabor = fTotalLabor_Sash
            Case "VistaLuxe Door Assembly", "VistaLuxe Window Assembly", "Bradedor VistaLuxe Oversized"
                Dim sDoorHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Hardware-Accessories", "Door Hardware")
                Dim fHardware As Single = 0
                ' Only the hinging codes S and SS carry hardware labor; any other value leaves
                ' fHardware at 0.
                If sHinging = "S" Then fHardware = 1 'Title 158
                If sHinging = "SS" Then fHardware = 2 'Title 159
                If sProductionLine_Unit = "VistaLuxe Door Assembly" Then
                    fTotalLabor = 0.583 'Labor for Title 9
                Else
                    fTotalLabor = 0.2 'Labor for Title 64
                End If
                If sGrilleApplication = "Performance Divided Lites" Then fTotalLabor = fTotalLabor + 0.2 * iNumPanelsWide 'Labor for Title 53

                'Sash Finishes:
                If sFrame_Species.Contains("Prime") Or sSash_Species.Contains("Prime") Then
                    fTotalLabor = fTotalLabor + 0.083 'Labor for Title 30
                Else
                    If (sFrame_Species = "Colored Prefinish" Or sSash_Species = "Colored Prefinish" Or sFrame_Species = "Stain with Double Coat Sealer" Or sSash_Species = "Stain with Double Coat Sealer") Then
                        fTotalLabor = fTotalLabor + 0.333 'Labor for Title 31
                    End If
                End If
                ' The oversized line shares the VistaLuxe rules and only adds this extra
                ' charge.
                If sProductionLine_Unit = "Bradedor VistaLuxe Oversized" Then
                    fTotalLabor = fTotalLabor + 0.05 'Labor for Title 0
                End If
                Dim sVistaLuxeAssembly As String = oAssembly.Name
                ' The two-wide and hinging hardware charges apply only to the door line and
                ' only when the assembly's product type does not mention Transom. Example: a
                ' two-wide SS door totals 0.583 + 1.4 + 2 × 0.333 = 2.649 before finish and
                ' mull labor.
                If sProductionLine_Unit = "VistaLuxe Door Assembly" And sProductTypeValue.Contains("Transom") = False Then
                    If bIsTwoWideUnit = True Then
                        fTotalLabor = fTotalLabor + 1.4 'Labor for Title 56
                    End If
                    fTotalLabor = fTotalLabor + fHardware * 0.333 'Labor for Titles 63, 64 and 65
                End If
                ' Each counted mull adds its own rate, so two spread mulls add 0.2.
                fTotalLabor = fTotalLabor + iStandardMullCount * 0.05 'Labor for Title 71
                fTotalLabor = fTotalLabor + iSpreadMullCount * 0.1 'Labor for Title 72
                fTotalLabor = fTotalLabor + iSteelStiffenerCount * 0.25 'Labor for Title 73
            Case "Sliding Patio Door Assembly"
                Dim iNumPanels As Single = 1
                If bIsThreeWideUnit = True And Not (sHinging = "AFA") Then
                    iNumPanels = 2
                End If
                Dim sFrame_Sash As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Frame Assembly") 'Setting the value to a variable
                Dim iRunningTotal_NumberOfFrames As Single = 0
                Dim iRunningTotal_NumberOfPanels As Single = 1
                ' The hinging code sets the frame, panel and stationary counts used below. AF,
                ' FA and the S variants have 1 frame, and AFA and FAAF have 2. The S variants
                ' and FAAF have 2 panels, and only the S variants have 1 stationary panel. Any
                ' other code leaves 0 frames, 1 panel and 0 stationary.
                If sHinging = "AF" Or sHinging = "FA" Or sHinging = "AFS" Or sHinging = "FAS" Or sHinging = "SAF" Or sHinging = "SFA" Then
                    iRunningTotal_NumberOfFrames = 1
                End If
                If sHinging = "AFA" Or sHinging = "FAAF" Then
                    iRunningTotal_NumberOfFrames = 2

                End If
                If sHinging = "AFS" Or sHinging = "FAS" Or sHinging = "SAF" Or sHinging = "SFA" Or sHinging = "FAAF" Then

                    iRunningTotal_NumberOfPanels = 2

                End If
                Dim iCount_StationaryPanels As Single = 0
                If sHinging = "AFS" Or sHinging = "FAS" Or sHinging = "SAF" Or sHinging = "SFA" Then
                    iCount_StationaryPanels = 1
                End If
                ' The patio total starts from this fixed charge and only gets the sash and
                ' frame subtotals added at 367, so those subtotals must not be assigned to
                ' fTotalLabor earlier.
                fTotalLabor = 1.775 'Labor for Title 139

                'Sash Labor Calculations:
                fTotalLabor_Sash = fTotalLabor_Sash + 0.418 'Labor for Title 4

                If bIsUltra = True Then 'Checking if the product line equals Ultra
                    fTotalLabor_Sash = fTotalLabor_Sash + 0.151 * iRunningTotal_NumberOfFrames 'Labor for Title 7
                    fTotalLabor_Sash = fTotalLabor_Sash + 0.118 * iRunningTotal_NumberOfPanels 'Labor for Title 8
                End If

                ' The SDL charge scales with both the lite count from the sub-unit loop and
                ' the panels wide.
                If sGrilleApplication = "Performance Divided Lites" Then fTotalLabor_Sash = fTotalLabor_Sash + 0.01875 * fWindowSubUnitSashGlassSectionSDL * iNumPanelsWide 'Labor for Title 20
                If sSash_Species <> "Unfinished" Then
                    fTotalLabor_Sash = fTotalLabor_Sash + 0.041 * iRunningTotal_NumberOfFrames 'Labor for Title 37
                    fTotalLabor_Sash = fTotalLabor_Sash + 0.122 * iRunningTotal_NumberOfPanels 'Title Number 38
                End If
                If bIsFourWideUnit = True Then fTotalLabor_Sash = fTotalLabor_Sash + 0.167 'Labor for Title 76

                ' This defaults to the panels wide. When stationary panels are installed at
                ' the frame setup, the frame count from the hinging code is used instead.
                Dim iCount_FullFramePanels As Single = iNumPanelsWide
                If sFrame_Sash = "Frame Setup and Stationary Panel(s) Installed" Then iCount_FullFramePanels = iRunningTotal_NumberOfFrames
                fTotalLabor_Sash = fTotalLabor_Sash + 0.092 * iCount_FullFramePanels
                'End SashLaborCalculations

                'Begin FrameLaborCalculations:
                fTotalLabor_Frame = 0.25 'Labor for Title 0 ; Math Node 
                If bIsUltra = True Then fTotalLabor_Frame = fTotalLabor_Frame + 0.333

                ' Custom width here comes from the assembly's "Call Width" instruction, not
                ' from CC_IsCustomWidthUnit as in the door branch. A missing instruction
                ' counts as standard width.
                Dim bIsCustomWidth As Boolean = False
                If Not oAssembly.Instructions("Call Width") Is Nothing Then
                    If oAssembly.Instructions("Call Width").Value = "Custom" Then bIsCustomWidth = True
                End If
                ' Exactly one of the two width charges always applies, and the two-, three-
                ' and four-wide surcharges also differ by custom width. Example: a non-Ultra,
                ' two-wide, standard-width frame with no mulls and the 0.333 branch at 340
                ' totals 0.25 + 0.033 + 0.5 + 0.16 + 0.333 + 0.083 = 1.359.
                If bIsCustomWidth = False Then fTotalLabor_Frame = fTotalLabor_Frame + 0.033
                If bIsCustomWidth = True Then fTotalLabor_Frame = fTotalLabor_Frame + 0.083
                If bIsTwoWideUnit = True And bIsCustomWidth = False Then fTotalLabor_Frame = fTotalLabor_Frame + 0.5
                If bIsTwoWideUnit = True And bIsCustomWidth = True Then fTotalLabor_Frame = fTotalLabor_Frame + 0.083
                If (bIsThreeWideUnit = True Or bIsFourWideUnit = True) And bIsCustomWidth = False Then fTotalLabor_Frame = fTotalLabor_Frame + 0.1
                If (bIsThreeWideUnit = True Or bIsFourWideUnit = True) And bIsCustomWidth = True Then fTotalLabor_Frame = fTotalLabor_Frame + 0.167
                fTotalLabor_Frame = fTotalLabor_Frame + 0.16 'Labor for Title 88 ;
                ' A frame assembly value containing "Setup" takes the lighter setup charge
                ' plus title 177 for two- or four-wide units. Any other value takes title 101.
                If (sFrame_Sash.Contains("Setup") = True) Then
                    fTotalLabor_Frame = fTotalLabor_Frame + 0.083
                    If bIsTwoWideUnit Or bIsFourWideUnit Then fTotalLabor_Frame = fTotalLabor_Frame + 0.25 'Labor for Title 177
                Else
                    fTotalLabor_Frame = fTotalLabor_Frame + 0.333 'Labor for Title 101
                End If
                fTotalLabor_Frame = fTotalLabor_Frame + 0.083 'Labor for Title 40

                If sFrame_Sash = "Frame Setup and Stationary Panel(s) Installed" Then
                    ' Moving panels are the total panels less the stationary ones. Example:
                    ' AFS has 2 panels and 1 stationary, giving 0.417 + 0.589 = 1.006. FAAF
                    ' has 2 panels and 0 stationary, giving 0.834.
                    fTotalLabor_Frame = fTotalLabor_Frame + 0.417 * (iRunningTotal_NumberOfPanels - iCount_StationaryPanels)
                    fTotalLabor_Frame = fTotalLabor_Frame + 0.589 * iCount_StationaryPanels
                End If

                'Punching flange charge:
                If iStandardMullCount > 0 Or iSpreadMullCount > 0 Or iSteelStiffenerCount > 0 Then
                    If bIsTwoWideUnit = True Then
                        fTotalLabor_Frame = fTotalLabor_Frame + 1.5 'Labor for Titles 13 and 14
                    End If
                    If bIsThreeWideUnit = True Then
                        fTotalLabor_Frame = fTotalLabor_Frame + 2.5 'Labor for Titles 15 and 16
                    End If
                End If

                If bIsUltra = True Then 'Checking if the product line equals Ultra
                    'Ultra Series: Exterior Casing or Accessory Title 60
                    If (sCasing_Jambs_Trim_ExteriorCasing <> "No Casing") And (sCasing_Jambs_Trim_ApplyExteriorCasing = "Yes") Then

                        fTotalLabor_Frame = fTotalLabor_Frame + 0.333 'Labor for Title 60

                    End If
                End If
                fTotalLabor = fTotalLabor + (fTotalLabor_Sash + fTotalLabor_Frame)
            Case Else
        End Select
        Return fTotalLabor
    End Function
    ''' <summary>
    ''' Builds a comma-separated list of capacity flags for the unit in a fixed order. Returns
    ''' an empty string when no flag applies.
    ''' </summary>
    Private Function AddLaborAssemblyInstructionsCapacityInfo(ByVal Common As VSACommon, ByVal oAssembly As MultilevelBom) As String
        'Local Variables
        Dim bIsImpactUnit As Boolean 'Variable used to store if the unit is an impact unit
        Dim iStandardMullCount As Integer = 0 'Variable used to hold the Standard Mull Count
        Dim iSpreadMullCount As Integer = 0 'Variable used to hold the Spread Mull Count
        Dim iSteelStiffenerCount As Integer = 0 'Variable used to hold the Steel Stiffener Count
        Dim sCasing_Jambs_Trim_DisplayUnit As String = "" 'Variable used to hold the display unit value
        Dim sCapacityInfoValue As String = "" 'Variable used to hold the capacity info plus the option
        Dim sExterior_SashColor As String = "" 'Variable used to hold the exterior color of the sash
        Dim sExterior_FrameColor As String = "" 'Variable used to hold the exterior color of the frame
        Dim sExterior_Sash_Frame_Color As String = "" 'Variable used to hold the exterior sash finish
        Dim sExterior_Frame_Frame_Color As String = "" 'Variable used to hold the exterior frame finish
        Dim sExteriorColor As String = "" 'Variable used to hold the actual color specification of the compnent instead of a frame or sash wording
        Dim sObscureOpaqueGlass As String = "" 'Variable used to hold the Obscure/Opaque Glass Option
        Dim sGlassType As String = "" 'Variable used to hold the glass type
        sCasing_Jambs_Trim_DisplayUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Display Unit")
        sExterior_Frame_Frame_Color = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Frame Finish")
        sExterior_Sash_Frame_Color = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Sash Finish")
        sExteriorColor = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Color")
        sExterior_FrameColor = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Frame Color")
        sExterior_SashColor = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Sash Color")
        sObscureOpaqueGlass = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(0), "Glass", "Obscure / Opaque Glass")
        sGlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Glass", "Glass Type")
        bIsImpactUnit = CSSharedFunctions.CC_IsImpact(Common.Windows(0))
        iStandardMullCount = 0
        iSpreadMullCount = 0
        iSteelStiffenerCount = 0
        For Each oMull As Mull In Common.Mulls
            With oMull
                If .MullType.ToString <> "AlignedWith" Then
                    Select Case .SelectedMullOption.BackendName
                        Case "Standard Mull"
                            iStandardMullCount = iStandardMullCount + 1
                        Case "Spread Mull"
                            iSpreadMullCount = iSpreadMullCount + 1
                        Case "Steel Stiffener"
                            iSteelStiffenerCount = iSteelStiffenerCount + 1
                    End Select
                End If
            End With
        Next
        sCapacityInfoValue = ""
        ' This is the first possible flag, so it assigns rather than appends. Every later flag
        ' appends with a trailing comma.
        If sExterior_Frame_Frame_Color = "Mica 70% Fluoropolymer" Or sExterior_Sash_Frame_Color = "Mica 70% Fluoropolymer" Then sCapacityInfoValue = "Mica,"
        If sExterior_Frame_Frame_Color = "Anodized" Or sExterior_Sash_Frame_Color = "Anodized" Then sCapacityInfoValue = sCapacityInfoValue & "Anodized,"
        If sExterior_Frame_Frame_Color = "Solid Copper" Or sExterior_Sash_Frame_Color = "Solid Copper" Then sCapacityInfoValue = sCapacityInfoValue & "Copper Clad,"
        If bIsImpactUnit = True Then sCapacityInfoValue = sCapacityInfoValue & "Impact,"
        ' Any exterior color, frame color or sash color containing "Custom" sets the flag,
        ' whatever words come before or after it.
        If sExteriorColor.Contains("Custom") Or sExterior_FrameColor.Contains("Custom") Or sExterior_SashColor.Contains("Custom") Then sCapacityInfoValue = sCapacityInfoValue & "Custom," 'Bradedor does their custom color choices differently when they start with different color selections. if they use "custom" it could mean "custom" "custom prefix" custom suffix" or "custom end" which will all look or contain the word "custom"
        If sObscureOpaqueGlass = "Spandrel (Opaque)" Then sCapacityInfoValue = sCapacityInfoValue & "Spandrel,"
        If sGlassType = "Art" Then sCapacityInfoValue = sCapacityInfoValue & "Art Glass,"
        If iSteelStiffenerCount > 0 Then sCapacityInfoValue = sCapacityInfoValue & "Steel Stiffeners,"
        ' Display is flagged for any answer other than "No", empty or "Display Unit Only".
        If sCasing_Jambs_Trim_DisplayUnit <> "No" And sCasing_Jambs_Trim_DisplayUnit <> "" And sCasing_Jambs_Trim_DisplayUnit <> "Display Unit Only" Then sCapacityInfoValue = sCapacityInfoValue & "Display,"
        ' The loop stops at the first match, so the flag is added once however many windows
        ' carry it.
        For Each oWindow As AWindow In Common.Windows 'Checking each window for a custom hardware color
            Dim HardwareColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Hardware Color")
            If HardwareColor = "Custom Hardware Color" Then
                sCapacityInfoValue = sCapacityInfoValue & "Custom Hardware Color,"
                Exit For
            End If
        Next
        ' Any panel style containing "Pet Portal" on any window sets the flag once.
        For Each oWindow As AWindow In Common.Windows 'Checking each window for a pet portal
            Dim sVistaLuxeScreen_Frame = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style")
            If sVistaLuxeScreen_Frame.Contains("Pet Portal") Then
                sCapacityInfoValue = sCapacityInfoValue & "Pet Portal,"
                Exit For
            End If
        Next
        ' Removes the trailing comma. Example: Mica and Impact become "Mica,Impact" rather
        ' than "Mica,Impact,".
        sCapacityInfoValue = sCapacityInfoValue.Trim(","c)
        Return sCapacityInfoValue
    End Function

#End Region

End Class
