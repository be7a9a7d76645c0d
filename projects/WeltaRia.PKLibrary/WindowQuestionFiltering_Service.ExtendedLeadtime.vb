' Works out which extended lead-time group codes apply to one window configuration and writes them
' as a single text value onto the supplied question. ExtendedLeadtime first reads the window's
' current answers, and those of its parent wrapping, into local variables. It then derives yes/no
' flags from the unit type checks, the glass sub units, the top and right mulls and the sub mull
' group. Only for vinyl units outside the excluded lines does it run a fixed sequence of rules,
' each appending a "GROUPn," code. The accumulated text always replaces the question's
' CurrentStringValue, so every call fully rewrites the previous answer.
Partial Public Class WindowQuestionFiltering_Service
    Inherits VSAPKLibrary

#Region "WindowQs_ExtendedLeadtime"

    ''' <summary>
    ''' Builds the group list from SourceWindow and stores it in
    ''' ExtendedLeadtimeGroup.CurrentStringValue. Rules run in a fixed order, and each code is
    ''' appended at most once, so the output order follows the order of the blocks below. For
    ''' example, a unit that gets only GROUP4 and GROUP5 ends with "GROUP4,GROUP5,", trailing comma
    ''' included.
    ''' </summary>
    Private Sub ExtendedLeadtime(ByVal SourceWindow As AWindow, ByRef ExtendedLeadtimeGroup As Question)

        ' With no target question there is nowhere to write, so nothing is read or computed.
        If ExtendedLeadtimeGroup Is Nothing Then Exit Sub

        Dim bGlassLaminated As Boolean
        Dim bGlassLaminated46 As Boolean
        Dim bCustomGlass As Boolean
        Dim bArtGlass As Boolean
        Dim bTripleGlazedSpace As Boolean
        Dim bOversizedUnit As Boolean
        Dim bExtendedGlass As Boolean
        Dim bObscureGlass As Boolean
        Dim bLowenergy As Boolean
        Dim bPencilGrids As Boolean
        Dim bIsGeometric As Boolean
        Dim bIsLatitude As Boolean
        Dim bIsSlidingWindow As Boolean
        Dim bIsExteriorDoor As Boolean
        Dim bIsSlidingDoor As Boolean
        Dim bIsFourWide As Boolean
        Dim bIsBow As Boolean
        Dim bIsBay As Boolean
        Dim bIsDHBay As Boolean
        Dim bIsCustomSize As Boolean
        Dim bIsFentech As Boolean
        Dim bIsWindquest As Boolean
        Dim bIsNarrowHead As Boolean
        Dim bTruncatedBowBay As Boolean
        Dim bIsRectangle As Boolean
        Dim bIsFieldService As Boolean
        Dim bMullSpread As Boolean
        Dim bMullReinforced As Boolean
        Dim bMullWindquest As Boolean
        Dim bMullImpact As Boolean

        Dim sProductType As String
        ' Starts empty so that each rule can simply concatenate. If no rule fires, or the vinyl
        ' check fails, the question receives this empty string.
        Dim sFinalGrouping As String = ""

        Dim sModel As String
        Dim sExteriorCasingAccessories As String
        ' The doubled-s variable holds the "Exterior Coating Color" answer, not a casing answer.
        ' Later rules test it for "Custom".
        Dim sExteriorCasingAccessoriess As String
        Dim sInteriorCasingAccessories As String
        Dim sExteriorCoating As String
        Dim sExteriorColor As String
        Dim sInteriorFinish As String
        Dim sInteriorColor As String
        Dim sApplyExteriorCasings As String
        Dim sHardwareColor As String
        Dim sDoorHardware As String
        Dim sFrameAssembly As String
        Dim sInteriorCasingsFinish As String
        Dim sUnitType As String
        Dim sBaseUnitType As String
        Dim sReplacementItem As String
        Dim sJambBase As String
        Dim sJambDepth As String
        Dim dOSWidth As Single
        Dim dOSHeight As Single
        Dim sInsulatedPlatform As String
        Dim sSeatBoardSpecies As String
        Dim sExtensionJambSpecies As String
        Dim sExtensionJambAndHeadFinish As String
        Dim sExtensionJambFinish As String

        ' These are declared As Object, so the comparisons and Contains calls made on them later
        ' are late bound at run time.
        Dim sNeatPlusCoating As Object
        Dim sGlassTypes As Object
        Dim sTripleGlazingSpaceGlass As Object
        Dim sObscureGlass As Object
        Dim sSubSashGTArt As String
        Dim sBarSize As String
        Dim sPerformance As String

        Dim sKerfJambs As String

        sProductType = SourceWindow.BaseProductType.ToString
        dOSWidth = SourceWindow.Width
        dOSHeight = SourceWindow.Height
        ' Computed once here and compared against "Performance Divided Lites" by several later
        ' rules (GROUP5, 13, 67, 40, 68, 70, 71).
        Dim sGrilleAppType As String = GetGrilleAppBackEndValue(SourceWindow.Grilleapp)

#Region "Unit Questions"
        '------------------------------------------------------
        '  Extract Required Unit Question Values Into Local
        '  Variables
        '------------------------------------------------------
        sExteriorColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Color", True)
        sExteriorCoating = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating", True)
        sExteriorCasingAccessoriess = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Exterior Coating Color", True)
        sInteriorFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Finish", True)
        sInteriorColor = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Color", True)
        sPerformance = GetQuestionCurrentBackEndValue(SourceWindow, "Performance", "Performance", True)
        ' The casing, jamb and platform answers come from the parent wrapping rather than from the
        ' window itself. This is why the "Casing-Jambs-Trim" reads pass
        ' SourceWindow.ParentWrapping.
        sExteriorCasingAccessories = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        sInteriorCasingAccessories = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True)
        sJambDepth = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
        ' This is the only read made with the last argument False. It is also checked against
        ' Nothing before use, in the sill-depth step.
        sJambBase = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Base", False)
        sKerfJambs = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Kerf Jambs", True)
        sApplyExteriorCasings = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True)
        sInsulatedPlatform = GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Insulated Platform", True)
        sFrameAssembly = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Frame Assembly", True)
        ' sBaseUnitType keeps the window's own Unit Type even after field service replaces
        ' sUnitType further down. Rules GROUP43 and GROUP58, and the custom-glass check, use this
        ' original value.
        sBaseUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        sHardwareColor = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color", True)
        sDoorHardware = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Hardware", True)
        sExtensionJambSpecies = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Extension Jamb Species", True)
        sSeatBoardSpecies = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Species", True)
        sExtensionJambFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Extension Jamb Finish", True)
        sExtensionJambAndHeadFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Finish", True)
        sInteriorCasingsFinish = GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Interior Casing/Accessories Finish", True)
        ' sSubSashGTArt actually holds the "Hinging" answer. GROUP19 excludes the value "S".
        sSubSashGTArt = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True)
        sNeatPlusCoating = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Preserve / Neat+ Coating", True)
        sGlassTypes = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass", True)
        ' When the unit's Glass answer is "Other", the specific choice under "Other Glass" is used
        ' instead.
        If sGlassTypes = "Other" Then sGlassTypes = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Other Glass", True)
        ' This repeats the same read and fallback as sGlassTypes, so sTripleGlazingSpaceGlass and
        ' sObscureGlass end up with the same value as sGlassTypes. GROUP7 and GROUP8 then compare
        ' that value against different literals.
        sTripleGlazingSpaceGlass = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass", True)
        If sTripleGlazingSpaceGlass = "Other" Then sTripleGlazingSpaceGlass = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Other Glass", True)
        sObscureGlass = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass", True)
        If sObscureGlass = "Other" Then sObscureGlass = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Other Glass", True)
        sModel = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
        '------------------------------------------------------------------------------------------------------------------------------------------------------
#End Region

        ' Stays 0 when there is no parent common. In that case the ">= 120" tests for GROUP51 and
        ' GROUP52 can never pass.
        Dim dWidth As Single = 0
        If SourceWindow.ParentCommon IsNot Nothing Then
            ' Gets the overall width of the window's sub mull group through the named custom
            ' value. This is the width GROUP51 and GROUP52 test, not the window's own width.
            dWidth = CustomValue("GetSMGOverallROWidth", CType(SourceWindow.ParentCommon, VSACommon), SourceWindow)
        End If

#Region "< Check >"
        '------------------------------------------------------
        '  Execute "Check" Statements to Set Values of
        '  Virtual Local Variables
        '------------------------------------------------------
        'Unit Type
        bIsRectangle = CC_IsRectangle(SourceWindow)
        bIsNarrowHead = CC_IsRadiusHead(SourceWindow)
        bIsGeometric = CC_IsGeometric(SourceWindow)
        bIsLatitude = CC_IsLatitude(SourceWindow)
        bIsWindquest = CC_IsWindquest(SourceWindow)
        bIsSlidingWindow = CC_IsSingleHung(SourceWindow)
        bIsExteriorDoor = CC_IsExteriorDoor(SourceWindow)
        bIsSlidingDoor = CC_IsSlidingDoor(SourceWindow)
        bIsFourWide = CC_IsFourWide(SourceWindow)
        bIsBow = CC_IsCasementBow(SourceWindow)
        bIsBay = CC_IsCasementBay(SourceWindow)
        bIsDHBay = CC_IsDoubleHungBay(SourceWindow)
        bIsCustomSize = CC_IsCustomSizeUnit(SourceWindow)
        bIsFentech = CC_IsFenTechUnit(SourceWindow)
        ' Set only when the series name matches and the model answer ends with "Narrow Profile".
        ' Because VB's And does not short-circuit, EndsWith is evaluated even when the series does
        ' not match.
        bTruncatedBowBay = (SourceWindow.SeriesName = "Windquest Series") And sModel.EndsWith("Narrow Profile")
        'Glass
        bGlassLaminated = False
        bGlassLaminated46 = False
        bTripleGlazedSpace = False
        bLowenergy = False
        ' Low energy here depends only on this exact Neat+ coating answer. GROUP7 combines it with
        ' oversize and the glass choice.
        If sNeatPlusCoating = "Glass Preserve with Neat+ Coating" Then
            bLowenergy = True
        End If
        bPencilGrids = False
        ' Without a grille application the bar size is not read, so bPencilGrids stays False.
        If SourceWindow.Grilleapp IsNot Nothing Then
            sBarSize = GetQuestionCurrentBackEndValue(SourceWindow.Grilleapp, "Bar Size", True)
            If sBarSize.Contains("Pencil") Then
                bPencilGrids = True
            End If
        End If
        bExtendedGlass = False
        bObscureGlass = False
        bOversizedUnit = False
        bCustomGlass = False
        bArtGlass = False
        sUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True)
        ' For field-service units, the rules that test sUnitType see the Replacement Item answer
        ' in place of the Unit Type.
        bIsFieldService = CC_IsFieldService(SourceWindow)
        If bIsFieldService Then
            sReplacementItem = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Item", True)
            sUnitType = sReplacementItem
        End If

        ' Only sub units of type Glass contribute. Every glass flag is only ever switched from
        ' False to True, so one matching glass sub unit is enough to set a flag for the whole
        ' window. With no glass sub units, all of these flags stay False.
        For Each objSub As AWindow In SourceWindow.SubUnits
            If objSub.SubUnitType = SubUnitTypes.Glass Then
                Dim sSubGlassType As Object
                Dim sSubObscureGlass As Object
                sSubGlassType = GetQuestionCurrentBackEndValue(objSub, "Glass", "Glass Type", True)
                sSubObscureGlass = GetQuestionCurrentBackEndValue(objSub, "Glass", "Obscure / Opaque Glass", True)
                ' "Lami46" also contains "Lami", so any sub unit that sets bGlassLaminated46 also
                ' sets bGlassLaminated.
                If sSubGlassType.Contains("Lami") Then
                    bGlassLaminated = True
                End If
                If sSubGlassType.contains("Lami46") Then
                    bGlassLaminated46 = True
                End If
                ' Any glass type other than "Clear" or empty counts as extended glass. For
                ' example, "Art" sets both bExtendedGlass and bArtGlass.
                If Not (sSubGlassType = "Clear" Or sSubGlassType = "") Then
                    bExtendedGlass = True
                End If
                If sSubObscureGlass = "Pattern (Obscure)" Then
                    bObscureGlass = True
                End If
                ' This tests the unit-level glass answer, not the sub unit's. The result is the
                ' same on every pass, but it is only reached when at least one glass sub unit
                ' exists.
                If Not CC_IsTripleGlazed(SourceWindow) And (sGlassTypes = "Solar Gain Low-E" Or sGlassTypes = "H-K LoE 240 Insulated" Or sGlassTypes = "Solar Advanced Control Low-E" Or sGlassTypes = "Insulated") Then
                    bTripleGlazedSpace = True
                End If
                ' An empty sub unit glass type counts as custom unless the base unit type is
                ' "Screen Only" or "Frame Only".
                If sSubGlassType = "Custom" Or ((sSubGlassType = "") And (sBaseUnitType <> "Screen Only") And (sBaseUnitType <> "Frame Only")) Then
                    bCustomGlass = True
                End If
                If sSubGlassType = "Art" Then
                    bArtGlass = True
                End If
                Dim height, width, area As Single
                width = objSub.Width
                height = objSub.Height
                ' The sub unit is oversized when width times height divided by 144 exceeds 24, or
                ' when either side exceeds 67. For example, 60 by 60 gives 3600 / 144 = 25, which
                ' exceeds 24. A 40 by 70 sub unit gives only 19.4 but is oversized because its
                ' height is over 67.
                area = (width * height) / 144
                If area > 24 Or width > 67 Or height > 67 Then
                    bOversizedUnit = True
                End If

            End If
        Next
        'Sill Depth
        Dim dDepth As Single = 0
        Dim dSillDepth As Single = 0
        Dim bOversizedJambDepth As Boolean = False
        ' Empty or missing jamb answers leave the depth at 0 and are not passed to Frac2Num.
        If sJambBase IsNot Nothing AndAlso sJambBase <> "" Then
            dDepth = Frac2Num(sJambBase)
        End If
        If sJambDepth IsNot Nothing AndAlso sJambDepth <> "" Then
            dSillDepth = Frac2Num(sJambDepth)
        End If
        ' Flags the jamb depth when Jamb Depth exceeds Jamb Base by more than 6.1875. For example,
        ' values of 8.5 and 2 differ by 6.5, which sets the flag.
        If dSillDepth - dDepth > 6.1875 Then
            bOversizedJambDepth = True
        End If
        'Mulls
        bMullSpread = False
        bMullImpact = False
        bMullWindquest = False
        bMullReinforced = False
        Dim iMulls As Integer = 0
        ' The top mull and the right mull are checked in the same way. A flag set by either mull
        ' stays set, so the result is the combination of both.
        If SourceWindow.TopMulls.Count > 0 Then
            ' A common mull sets bMullImpact when the performance answer contains either "Impact
            ' Missile" or "Hurricane Zone".
            If SourceWindow.TopMull.MullType = MullTypes.Common And (sPerformance.Contains("Impact Missile") Or sPerformance.Contains("Hurricane Zone")) Then
                bMullImpact = True
            End If
            If bIsWindquest And SourceWindow.TopMull.MullType = MullTypes.Divider Then
                bMullWindquest = True
            End If
            ' The chain of AndAlso checks guards the option list and the selected option against
            ' Nothing before they are read.
            If SourceWindow.TopMull.MullType = MullTypes.Divider AndAlso SourceWindow.TopMull.MullOptions IsNot Nothing _
                   AndAlso SourceWindow.TopMull.MullOptions.Count > 0 AndAlso SourceWindow.TopMull.SelectedMullOption IsNot Nothing Then
                ' Spread is matched on DisplayName, while reinforced is matched on BackendName.
                ' The ElseIf means one mull sets at most one of the two flags, although the other
                ' mull may still set the other.
                If SourceWindow.TopMull.SelectedMullOption.DisplayName = "Spread Mull" Then
                    bMullSpread = True
                ElseIf SourceWindow.TopMull.SelectedMullOption.BackendName = "Reinforced Mull" Then
                    bMullReinforced = True
                End If
            End If
        End If
        If SourceWindow.RightMulls.Count > 0 Then
            If SourceWindow.RightMull.MullType = MullTypes.Common And (sPerformance.Contains("Impact Missile") Or sPerformance.Contains("Hurricane Zone")) Then
                bMullImpact = True
            End If
            If bIsWindquest And SourceWindow.RightMull.MullType = MullTypes.Divider Then
                bMullWindquest = True
            End If
            If SourceWindow.RightMull.MullType = MullTypes.Divider AndAlso SourceWindow.RightMull.MullOptions IsNot Nothing _
               AndAlso SourceWindow.RightMull.MullOptions.Count > 0 AndAlso SourceWindow.RightMull.SelectedMullOption IsNot Nothing Then
                If SourceWindow.RightMull.SelectedMullOption.DisplayName = "Spread Mull" Then
                    bMullSpread = True
                ElseIf SourceWindow.RightMull.SelectedMullOption.BackendName = "Reinforced Mull" Then
                    bMullReinforced = True
                End If
            End If
        End If
        ' Counts the divider mulls in the window's sub mull group. GROUP17 requires at least one.
        ' Without a parent common or a group, the count stays 0.
        If SourceWindow.ParentCommon IsNot Nothing Then
            Dim SMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(SourceWindow)
            If SMG IsNot Nothing Then
                For Each objMull As Mull In SMG.Mulls
                    If objMull.MullType = MullTypes.Divider Then
                        iMulls += 1
                    End If
                Next
            End If
        End If


#End Region

        '------------------------------------------------------
        '  Execute Statements to Set Value of Local Variable
        '------------------------------------------------------
        '--------------------------
        '  Defaults
        '--------------------------
        If CC_IsVinyl(SourceWindow) And Not (CC_IsForgent(SourceWindow) Or SourceWindow.ParentWindowset.Name.Contains("Teutonic")) Then
            'Starting Items
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' The exterior casing must be something other than "No Casing", and the answer to
                ' applying it must be "Yes".
                If sExteriorCasingAccessories <> "No Casing" And sApplyExteriorCasings = "Yes" Then sFinalGrouping = sFinalGrouping & "GROUP2,"
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' The unit qualifies if it has an exterior coating or an interior laminate, and a
                ' radius or geometric head. A custom coating color, or an undecided interior
                ' color, gives GROUP64 instead of GROUP3.
                If ((sExteriorCoating = "Yes") Or (sInteriorFinish = "Interior Laminate")) And (bIsNarrowHead Or bIsGeometric) Then
                    If sExteriorCasingAccessoriess.Contains("Custom") Or sInteriorColor = "Undecided" Then
                        sFinalGrouping = sFinalGrouping & "GROUP64,"
                    Else
                        sFinalGrouping = sFinalGrouping & "GROUP3,"
                    End If
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' This is the same coating-or-laminate test, but only without a custom coating
                ' color. GROUP5 is added only on top of GROUP4, when divided lites are selected.
                If ((sExteriorCoating = "Yes") Or (sInteriorFinish = "Interior Laminate")) And (Not sExteriorCasingAccessoriess.Contains("Custom")) Then
                    sFinalGrouping = sFinalGrouping & "GROUP4,"
                    If sGrilleAppType = "Performance Divided Lites" Then sFinalGrouping = sFinalGrouping & "GROUP5,"
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' All four conditions must hold: low energy, an oversized glass sub unit, a glass
                ' answer of "Solar Gain Low-E", and no triple glazing.
                If (bLowenergy And bOversizedUnit And ((sTripleGlazingSpaceGlass = "Solar Gain Low-E") And Not CC_IsTripleGlazed(SourceWindow))) Then
                    sFinalGrouping = sFinalGrouping & "GROUP7,"
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' Because of the ElseIf, a Lami46 unit from the bIsWindquest line gets GROUP56 and
                ' is never checked for GROUP8.
                If bIsWindquest And bGlassLaminated46 Then
                    sFinalGrouping = sFinalGrouping & "GROUP56,"
                ElseIf bGlassLaminated Or bCustomGlass Or sPerformance = "Impact" Then
                    ' For "Sash Only", the unit glass answer must not be "No Glass".
                    If (sUnitType = "Complete Unit") Or ((sUnitType = "Sash Only") And Not (sObscureGlass = "No Glass")) Or (sUnitType = "Glass Only") Then
                        sFinalGrouping = sFinalGrouping & "GROUP8,"
                    End If
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' And binds tighter than Or in VB, so this reads as: (contains "Impact" and is not
                ' "Non-Impact") or contains "Hurricane Zone". The result is GROUP67 for complete
                ' or sash units with divided lites, and GROUP10 otherwise.
                If (sPerformance.Contains("Impact")) And Not (sPerformance = "Non-Impact") Or (sPerformance.Contains("Hurricane Zone")) Then
                    If ((sUnitType = "Complete Unit") Or (sUnitType = "Sash Only")) And (sGrilleAppType = "Performance Divided Lites") Then
                        sFinalGrouping = sFinalGrouping & "GROUP67,"
                    ElseIf (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") Then
                        sFinalGrouping = sFinalGrouping & "GROUP10,"
                    End If
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                If sGrilleAppType = "Performance Divided Lites" Then sFinalGrouping = sFinalGrouping & "GROUP13,"
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                If (bIsExteriorDoor And bIsLatitude) Then
                    ' The cut-off is inclusive. A width of 82 gives GROUP33, while 82.5 gives
                    ' GROUP34.
                    If SourceWindow.Width <= 82 Then
                        sFinalGrouping = sFinalGrouping & "GROUP33,"
                    Else
                        sFinalGrouping = sFinalGrouping & "GROUP34,"
                    End If
                End If
            End If
            ' This has no unit-type guard. It needs at least one divider in the sub mull group
            ' plus a spread or reinforced top or right mull, and it skips bIsWindquest units.
            If (iMulls >= 1) And (bMullSpread Or bMullReinforced) And Not bIsWindquest Then
                sFinalGrouping = sFinalGrouping & "GROUP17,"
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' The rule applies to non-rectangular casements on the bIsLatitude line, unless
                ' the Hinging answer is "S".
                If (bIsLatitude) And (sProductType = "Casement") And Not (sSubSashGTArt = "S") And Not bIsRectangle Then
                    sFinalGrouping = sFinalGrouping & "GROUP19,"
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                If (bIsLatitude) And (bIsSlidingWindow) And Not bIsRectangle Then
                    sFinalGrouping = sFinalGrouping & "GROUP20,"
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' The hardware colour list here has no "Oil Rubbed", while the casement and awning
                ' rule below does. "Oil Rubbed" can therefore give GROUP22 but never GROUP66.
                If (bIsSlidingDoor And bIsFourWide And (sHardwareColor = "Antique Brass" Or sHardwareColor = "Antique Nickel" Or sHardwareColor = "Bright Brass" Or sHardwareColor = "Matte Black" Or sHardwareColor = "Rustic Umber" Or sHardwareColor = "Satin Nickel" Or sHardwareColor = "Custom Hardware Color")) Then
                    sFinalGrouping = sFinalGrouping & "GROUP66,"
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                If (sProductType = "Casement" Or sProductType = "Awning") And (sHardwareColor = "Antique Brass" Or sHardwareColor = "Antique Nickel" Or sHardwareColor = "Bright Brass" Or sHardwareColor = "Matte Black" Or sHardwareColor = "Rustic Umber" Or sHardwareColor = "Satin Nickel" Or sHardwareColor = "Oil Rubbed" Or sHardwareColor = "Custom Hardware Color") Then
                    sFinalGrouping = sFinalGrouping & "GROUP22,"
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' These two performance tests cannot both pass. "Non-Impact" is an exact value
                ' that does not contain "Energy Performance", so a unit gets at most one of
                ' GROUP24 and GROUP25.
                If (bIsWindquest) And (sPerformance = "Non-Impact") Then
                    sFinalGrouping = sFinalGrouping & "GROUP24,"
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                If (bIsWindquest) And (sPerformance.Contains("Energy Performance")) Then
                    sFinalGrouping = sFinalGrouping & "GROUP25,"
                End If
            End If
            ' Added without the unit-type guard whenever a divider top or right mull sits on a
            ' bIsWindquest unit.
            If (bMullWindquest) Then
                sFinalGrouping = sFinalGrouping & "GROUP32,"
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' This rule and the three finish rules below each choose between two codes. The
                ' first code is used when the relevant finish is "Unfinished", and the second for
                ' any other non-empty finish.
                If (bIsLatitude Or bIsWindquest) And (sKerfJambs = "Yes") Then
                    If (sExtensionJambFinish = "Unfinished") Then
                        sFinalGrouping = sFinalGrouping & "GROUP35,"
                    Else
                        sFinalGrouping = sFinalGrouping & "GROUP36,"
                    End If
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' Needs a radius or geometric head, interior casing other than "None", and a
                ' non-empty casing finish.
                If (bIsLatitude Or bIsWindquest) And (bIsNarrowHead Or bIsGeometric) And (Not sInteriorCasingAccessories = "None") And (Not sInteriorCasingsFinish = "") Then
                    If (sInteriorCasingsFinish = "Unfinished") Then
                        sFinalGrouping = sFinalGrouping & "GROUP37,"
                    Else
                        sFinalGrouping = sFinalGrouping & "GROUP38,"
                    End If
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' The standard jamb depth is compared as text: "2" for bIsLatitude and "2 1/8" for
                ' bIsWindquest. Any other string, including "2.0", counts as non-standard.
                If ((bIsLatitude And Not (sJambDepth = "2")) Or (bIsWindquest And Not (sJambDepth = "2 1/8"))) And (bIsNarrowHead Or bIsGeometric) And (Not sExtensionJambFinish = "") Then
                    If (sExtensionJambFinish = "Unfinished") Then
                        sFinalGrouping = sFinalGrouping & "GROUP39,"
                    Else
                        sFinalGrouping = sFinalGrouping & "GROUP41,"
                    End If
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' Extension jamb species that contain "Veneer" or "Laminate" are excluded.
                If (Not sExtensionJambSpecies.Contains("Veneer")) And (Not sExtensionJambSpecies.Contains("Laminate")) And (bIsLatitude Or bIsWindquest) And (Not sExtensionJambFinish = "") Then
                    If (sExtensionJambFinish = "Unfinished") Then
                        sFinalGrouping = sFinalGrouping & "GROUP46,"
                    Else
                        sFinalGrouping = sFinalGrouping & "GROUP47,"
                    End If
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                If (bIsLatitude Or bIsWindquest) And (sExteriorCoating = "Yes") And (sExteriorCasingAccessoriess.Contains("Custom")) Then
                    sFinalGrouping = sFinalGrouping & "GROUP42,"
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' Uses the original Unit Type rather than a field-service replacement item.
                If (bIsLatitude Or bIsWindquest) And (Not sInteriorCasingAccessories = "None") And ((sBaseUnitType = "Complete Unit") Or (sBaseUnitType = "Frame Only")) Then
                    sFinalGrouping = sFinalGrouping & "GROUP43,"
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                If (bIsLatitude) And (sExteriorColor = "Beige") And (sInteriorColor = "White Ash Laminate") Then
                    sFinalGrouping = sFinalGrouping & "GROUP44,"
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' Only custom-size units with an outside width of at least 96 get GROUP45.
                If (bIsLatitude And bIsCustomSize) And (dOSWidth >= 96) Then
                    sFinalGrouping = sFinalGrouping & "GROUP45,"
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' Bow or bay units with a pine seat board and a primed or painted extension jamb
                ' finish get GROUP48.
                If (bIsLatitude) And (bIsBow Or bIsBay) And (sSeatBoardSpecies = "Pine") And (sExtensionJambAndHeadFinish = "Primed" Or sExtensionJambAndHeadFinish = "Beige Painted" Or sExtensionJambAndHeadFinish = "White Painted") Then
                    sFinalGrouping = sFinalGrouping & "GROUP48,"
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                If (bIsLatitude) And (bIsBay Or bIsBow Or bIsDHBay) And (sInsulatedPlatform = "Yes") Then
                    sFinalGrouping = sFinalGrouping & "GROUP49,"
                End If

            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' Uses the sub mull group width from CustomValue, which is 0 without a parent
                ' common.
                If (bIsLatitude) And (bIsBay Or bIsBow Or bIsDHBay) And (dWidth >= 120) Then
                    sFinalGrouping = sFinalGrouping & "GROUP51,"
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' This is GROUP51's condition plus a finish check, so every unit that receives
                ' GROUP52 has also received GROUP51.
                If (bIsLatitude) And (bIsBay Or bIsBow Or bIsDHBay) And (dWidth >= 120) And (sExtensionJambAndHeadFinish = "Clear Coat" Or sExtensionJambAndHeadFinish = "Stained" Or sExtensionJambAndHeadFinish = "White Painted" Or sExtensionJambAndHeadFinish = "Beige Painted") Then
                    sFinalGrouping = sFinalGrouping & "GROUP52,"
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                If (bIsLatitude) And (bIsFourWide And bIsSlidingDoor) Then
                    If (bIsCustomSize) Then
                        sFinalGrouping = sFinalGrouping & "GROUP53,"
                    End If
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                If (bIsLatitude) And (bIsExteriorDoor) Then
                    ' A door on the bIsLatitude line qualifies with any one of extended, obscure,
                    ' pencil-grid or triple-glazed-space glass.
                    If (bExtendedGlass Or bObscureGlass Or bPencilGrids Or bTripleGlazedSpace) Then
                        sFinalGrouping = sFinalGrouping & "GROUP54,"
                    End If
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                If (bIsLatitude) And (bIsFentech) And Not (bIsRectangle) Then
                    sFinalGrouping = sFinalGrouping & "GROUP55,"
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' Applies to truncated or FenTech units outside the bIsLatitude line. GROUP62 is
                ' used for "Non-Impact" or any "Energy Performance" answer, and GROUP61 for every
                ' other performance value.
                If (bTruncatedBowBay Or bIsFentech) And Not (bIsLatitude) Then
                    If Not (sPerformance = "Non-Impact") And Not (sPerformance.Contains("Energy Performance")) Then
                        sFinalGrouping = sFinalGrouping & "GROUP61,"
                    Else
                        sFinalGrouping = sFinalGrouping & "GROUP62,"
                    End If
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' The guard already excludes the listed types, so this rule additionally requires
                ' the unit type to be exactly "Complete Unit".
                If bIsWindquest And (bIsSlidingDoor) And (sUnitType = "Complete Unit") Then
                    sFinalGrouping = sFinalGrouping & "GROUP57,"
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' This tests the original Unit Type. The guard above rejects an sUnitType of
                ' "Screen Only", so the "Screen Only" branch can only match when field service has
                ' replaced sUnitType with a different item.
                If (bIsWindquest) And (bIsSlidingDoor) And ((sBaseUnitType = "Sash Only") Or (sBaseUnitType = "Screen Only")) Then
                    sFinalGrouping = sFinalGrouping & "GROUP58,"
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                If (bIsWindquest) And (bIsSlidingWindow) And Not (bIsRectangle) Then
                    sFinalGrouping = sFinalGrouping & "GROUP59,"
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                If (bIsLatitude Or bIsWindquest) And (bArtGlass) Then
                    sFinalGrouping = sFinalGrouping & "GROUP63,"
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                If (bIsLatitude) And (sInteriorFinish = "Interior Laminate") Then
                    If (sInteriorColor = "Dark Oak Laminate" Or sInteriorColor = "Natural Cherry Laminate" Or sInteriorColor = "Natural Oak Laminate") Then
                        sFinalGrouping = sFinalGrouping & "GROUP65,"
                    End If
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                If (bIsLatitude Or bIsWindquest) And sGrilleAppType = "Performance Divided Lites" Then
                    ' Grillepattern is read directly here, and only when divided lites are
                    ' selected.
                    If (SourceWindow.Grillepattern.DisplayName = "Spider") Or (SourceWindow.Grillepattern.DisplayName = "Gothic") Then
                        sFinalGrouping = sFinalGrouping & "GROUP40,"
                    End If
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                If (bIsWindquest) Then
                    ' "Non-Impact" is tested first, so the later Contains("Impact") branch never
                    ' receives it. Non-impact units get GROUP70 with an exterior coating and
                    ' GROUP68 without one. Impact or hurricane units get GROUP71 only with a
                    ' coating.
                    If (sPerformance = "Non-Impact") Then
                        If (sUnitType = "Complete Unit") Or (sUnitType = "Sash Only") Then
                            If (sGrilleAppType = "Performance Divided Lites") Then
                                If sExteriorCoating = "Yes" Then
                                    sFinalGrouping = sFinalGrouping & "GROUP70,"
                                Else
                                    sFinalGrouping = sFinalGrouping & "GROUP68,"
                                End If
                            End If
                        End If
                    ElseIf (sPerformance.Contains("Impact") Or sPerformance.Contains("Hurricane Zone")) Then
                        If (sUnitType = "Complete Unit") Or (sUnitType = "Sash Only") Then
                            If (sGrilleAppType = "Performance Divided Lites") Then
                                If sExteriorCoating = "Yes" Then
                                    sFinalGrouping = sFinalGrouping & "GROUP71,"
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            If (sUnitType <> "Glass Only") And (sUnitType <> "Screen Only") And (sUnitType <> "Component Part Kit") And (sUnitType <> "Parts") And (sUnitType <> "Parts Only") Then
                ' Non-rectangular FenTech units with an exterior coating get GROUP69.
                If (bIsFentech) And Not (bIsRectangle) And sExteriorCoating = "Yes" Then
                    sFinalGrouping = sFinalGrouping & "GROUP69,"
                End If
            End If
        End If
        ' Always overwrites the question's value, with the empty string when nothing applied. For
        ' example, a non-vinyl unit clears any earlier group list.
        ExtendedLeadtimeGroup.CurrentStringValue = sFinalGrouping

        '--------------------------------------------
        '  Disposals Not Defined for Local Variable
        '--------------------------------------------

    End Sub

#End Region

End Class
