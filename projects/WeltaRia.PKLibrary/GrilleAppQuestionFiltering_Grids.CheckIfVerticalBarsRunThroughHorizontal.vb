' Validates grille bar layouts for a window's glass and builds the glass's grille
' bill-of-materials assembly. CheckIfVerticalBarsRunThroughHorizontal compares the answers to
' visible "Vertical Bar" and "Horizontal Bar" questions against two bar thicknesses.
' ReportGrilleLimitations walks each grille bar entry from notch to notch, checks each segment
' against minimum lengths, and adds at most one Limitations error to the window. ReportGrilles
' works out a panel label, names a MultilevelBom assembly by grille location and material, then
' parses and sorts the bars. It hands them to vinyl, wood or purchased-part helpers, and
' GetGlassSUforGlassObject finds the glass subunit those purchase checks use.
Imports WeltaRia.PKLibrary.CommonConstants
Imports TormeVex
Imports WeltaRia

Partial Public Class GrilleAppQuestionFiltering_Grids
	Inherits WeltaRia.VSAPKLibrary

#Region "Private Methods"

    ''' <summary>
    ''' Returns True only when the two thicknesses differ and sBarThickness2 also differs from the
    ''' grille app's BarThickness. A visible vertical bar question must then be answered with the
    ''' thicker value while no visible horizontal bar question is. For example, with 0.625 and
    ''' 0.875, a vertical answer whose Frac2Num value is 0.875 and no horizontal answer at 0.875
    ''' gives True.
    ''' </summary>
    Private Function CheckIfVerticalBarsRunThroughHorizontal(ByVal oWindow As WeltaRia.AWindow, _
                                                            ByVal oGlass As WeltaRia.Glass, _
                                                            ByVal sBarThickness As Single, _
                                                            ByVal sBarThickness2 As Single) As Boolean
        ' Stays False when sBarThickness2 equals the grille app thickness, when the two
        ' thicknesses are equal (neither side of the match can then hold), or when no question
        ' qualifies; once set True it is never reset.
        Dim blnResult As Boolean = False

        'only need to check if horizontal bars are not the same thickness
        If sBarThickness2 <> oWindow.Grilleapp.BarThickness Then
            'Check if vertical bars are being used
            Dim oQ As WeltaRia.Question
            For Each oQ In oGlass.Questions.VisibleQuestions
                ' Each side of the Or matches the answer against the larger thickness only, so the
                ' answer never has to equal the smaller one.
                If oQ.DisplayName.Contains("Vertical Bar") AndAlso (((Frac2Num(oQ.CurrentAnswer.DisplayName) = sBarThickness2) And (sBarThickness2 > sBarThickness)) _
                    Or ((Frac2Num(oQ.CurrentAnswer.DisplayName) = sBarThickness) And (sBarThickness > sBarThickness2))) Then
                    '1.  Find out which bar thickness to determine vertical over/below 
                    '                    2.  If any horizontal bars are the same thickness as the vertical bars, then pieces do not run through
                    Dim blnSameThickness As Boolean = False
                    Dim oQH As WeltaRia.Question
                    ' The inner scan does not depend on the current vertical question, so it
                    ' reaches the same verdict for every matching vertical bar.
                    For Each oQH In oGlass.Questions.VisibleQuestions
                        If oQH.DisplayName.Contains("Horizontal Bar") AndAlso (((Frac2Num(oQH.CurrentAnswer.DisplayName) = sBarThickness2) And (sBarThickness2 > sBarThickness)) _
                             Or ((Frac2Num(oQH.CurrentAnswer.DisplayName) = sBarThickness) And (sBarThickness > sBarThickness2))) Then
                            blnSameThickness = True
                        End If
                    Next
                    ' A horizontal bar at the same thickness as the vertical one means the pieces
                    ' do not run through, so that vertical bar does not set the result.
                    If Not blnSameThickness Then
                        blnResult = True
                    End If
                End If
            Next
        End If

        Return blnResult
    End Function


    ''' <summary>
    ''' Checks the grille bar entries in GBBom against minimum segment lengths and records one error
    ''' Limitations on oW when a segment is too short. It then runs ValidateHubSize for two pattern
    ''' identifiers. GlassNum, SurroundBom, GrilleLocation and GrilleSettings are not read here.
    ''' </summary>
    Private Sub ReportGrilleLimitations(ByRef oW As WeltaRia.Window, _
                        ByVal oGlass As WeltaRia.Glass, _
                        ByVal GlassNum As Integer, _
                        ByVal GBBom() As GrilleBarBom, _
                        ByVal SurroundBom() As GrilleBarBom, _
                        ByVal GrilleLocation As GATypes, _
                        ByVal GrilleSettings As GrilleSettings)

        ' The bar size back-end value is read only so the GAI 10 branch can choose its
        ' between-bars limit from the fraction text.
        Dim oQestion As WeltaRia.Question = oW.Grilleapp.Questions("Bar Size")
        Dim bool As Boolean = True

        'sbBarSizeCode = header information
        Dim sBarSizeCode As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oQestion, bool)

        'Check against Notch Location and Minimum Notch Length limitations

        Dim dMinGrilleDistBetweenBars As Single
        Dim dMinNotchLengths As Single
        Dim dMinGrilleDistanceFromAirFrameToBar As Single

        ' Only GAI 20 sets the minimum notch length. For GAI 10 dMinNotchLengths stays 0, so the
        ' notch check below, which needs both limits above zero, does not run. Any other GAI
        ' leaves all three limits at 0.
        If oW.Grilleapp.GAI = 20 Then
            dMinNotchLengths = 3
            dMinGrilleDistBetweenBars = 4
            dMinGrilleDistanceFromAirFrameToBar = 35
        ElseIf oW.Grilleapp.GAI = 10 Then
            ' The tested text includes the inch mark, so "3/4""" matches a code containing 3/4
            ' followed by a double quote.
            If sBarSizeCode.Contains("3/4""") Then
                dMinGrilleDistBetweenBars = 4.75
            ElseIf sBarSizeCode.Contains("5/8""") Then
                dMinGrilleDistBetweenBars = 3.3125
            End If

        End If

        Dim oMinNotchLengthLimit As WeltaRia.Limitations = Nothing

        'Min Notch Length Limit
        'Check for min notch length
        If dMinNotchLengths > 0 And dMinGrilleDistBetweenBars > 0 Then
            'Limit on horizontal bars
            'Add up notches for Horizontal Bar Type 1
            Dim i As Integer
            ' UBound works on the array bounds, so each entry is visited; entries with zero length
            ' or zero quantity are skipped without any check.
            For i = 0 To UBound(GBBom)
                If GBBom(i).Length > 0 AndAlso GBBom(i).Quantity > 0 Then
                    'Adjust angles
                    Dim dBarLessNotches As Single = 0
                    'results
                    Dim bnContinue As Boolean = True
                    ' Limit of 1/4" on exterior grille bars with air frame.

                    If GBBom(i).Notches IsNot Nothing AndAlso GBBom(i).Notches.Count > 0 Then
                        ' For a flat exterior bar without air frame in one of the listed patterns,
                        ' bnContinue flips from True to False. The whole notch walk, including the
                        ' end segment, is then skipped for that bar.
                        If GBBom(i).BarType = GrilleBarTypes.flat_exterior_grille_bar_no_airframe Then
                            Select Case oW.Grillepattern.GPI
                                Case GPIValues.SEM_Grid_Custom_Muntin_Grid, _
                                     GPIValues.SEM_Grid_Foot_Small_Varied_Grid, _
                                     GPIValues.SEM_Grid_No_Mntn_With_Exr_Brs, _
                                     GPIValues.SEM_Grid_Parting_Line_Muntin_Grid, _
                                     GPIValues.SEM_Grid_Quadrant_Full_Grid, _
                                     GPIValues.Transom_Grid_Custom_Muntin_Grid, _
                                     GPIValues.Transom_Grid_Foot_Small_Varied_Grid, _
                                     GPIValues.Transom_Grid_Parting_Line_Muntin_Grid, _
                                     GPIValues.Transom_Grid_Quandrant_Full_Grid, _
                                     GPIValues.Transom_Grid_No_Mntn_With_Exr_Brs  ' PK-4502 
                                    bnContinue = Not bnContinue
                            End Select
                        End If
                        If bnContinue Then
                            Dim k As Integer
                            ' Notch Length is used as a position along the bar. The first segment
                            ' runs from the bar start to the first notch; later ones are the gap
                            ' between consecutive notch positions. A segment with a zero cut angle
                            ' at both ends must reach dMinNotchLengths, otherwise
                            ' dMinGrilleDistBetweenBars. Example for GAI 20: notches at 2.5 and 8
                            ' give segments 2.5 and 5.5. The 2.5 segment fails both 3 and 4, so
                            ' the error is raised.
                            For k = 0 To GBBom(i).Notches.Count - 1
                                ' Notches with zero length are ignored and produce no segment of
                                ' their own.
                                If GBBom(i).Notches(k).Length > 0 Then
                                    'PK-3252 Need to filter grille : Grille test # 54
                                    bnContinue = True
                                    ' A running length of 0 marks that no earlier positive notch
                                    ' has been measured, so this notch is measured from the bar's
                                    ' start cut BarCutAngle(0).
                                    If dBarLessNotches = 0 Then
                                        'First notch
                                        dBarLessNotches = GBBom(i).Notches(k).Length
                                        If Not SinglesAreEqual(GBBom(i).BarCutAngle(0), 0.0, 0.001) Then
                                            bnContinue = False
                                        End If
                                    Else
                                        'Other notches
                                        'Notch Length and pattern
                                        dBarLessNotches = GBBom(i).Notches(k).Length - GBBom(i).Notches(k - 1).Length
                                        ' The segment's left boundary is the previous notch's cut,
                                        ' so a non-zero angle there also moves the segment onto
                                        ' the larger between-bars limit.
                                        If Not SinglesAreEqual(GBBom(i).Notches(k - 1).CutAngle, 0.0, 0.001) Then
                                            bnContinue = False
                                        End If
                                    End If
                                    If Not SinglesAreEqual(GBBom(i).Notches(k).CutAngle, 0.0, 0.001) Then
                                        bnContinue = False
                                    End If
                                    If (bnContinue And dMinNotchLengths > dBarLessNotches) Or (Not bnContinue And dMinGrilleDistBetweenBars > dBarLessNotches) Then
                                        ' The first failing segment creates the error and ends the
                                        ' notch walk for this bar; the end segment below is still
                                        ' measured.
                                        oMinNotchLengthLimit = New WeltaRia.Limitations
                                        Exit For
                                    End If
                                End If
                            Next k
                            ' The end segment is judged afresh, bounded by the last notch cut and
                            ' the bar's far cut BarCutAngle(1).
                            bnContinue = True
                            'End notch
                            If Not SinglesAreEqual(GBBom(i).BarCutAngle(1), 0.0, 0.001) Then
                                bnContinue = False
                            End If
                            If Not SinglesAreEqual(GBBom(i).Notches(GBBom(i).Notches.Count - 1).CutAngle, 0.0, 0.001) Then
                                bnContinue = False
                            End If
                            ' Example: bar length 30 with last notch at 27 leaves 3; with square
                            ' cuts and GAI 20, 3 > 3 is False, so this segment passes.
                            dBarLessNotches = GBBom(i).Length - GBBom(i).Notches(GBBom(i).Notches.Count - 1).Length
                            If (bnContinue And dMinNotchLengths > dBarLessNotches) Or (Not bnContinue And dMinGrilleDistBetweenBars > dBarLessNotches) Then
                                ' The Is Nothing guard keeps the object already created by the
                                ' notch walk instead of replacing it.
                                If oMinNotchLengthLimit Is Nothing Then oMinNotchLengthLimit = New WeltaRia.Limitations
                            End If
                            'End angles
                        End If
                    Else
                        ' Reached only for a bar whose notch list is missing or empty, so the whole bar is
                        ' one segment bounded by its two end cuts.
                        dBarLessNotches = GBBom(i).Length
                        ' Both end cuts must be square for the shorter notch minimum to apply to
                        ' the whole bar.
                        bnContinue = True
                        If Not SinglesAreEqual(GBBom(i).BarCutAngle(0), 0.0, 0.001) Then
                            bnContinue = False
                        End If
                        If Not SinglesAreEqual(GBBom(i).BarCutAngle(1), 0.0, 0.001) Then
                            bnContinue = False
                        End If
                        If (bnContinue And dMinNotchLengths > dBarLessNotches) Or (Not bnContinue And dMinGrilleDistBetweenBars > dBarLessNotches) Then
                            If oMinNotchLengthLimit Is Nothing Then oMinNotchLengthLimit = New WeltaRia.Limitations
                        End If
                    End If

                    ' The error object persists across bars, so the first bar that fails fills in
                    ' and adds the error and Exit For stops the bar loop. At most one such error
                    ' is added per call.
                    If oMinNotchLengthLimit IsNot Nothing Then
                        oMinNotchLengthLimit.LimitationLevel = LimitationLevels.Error
                        oMinNotchLengthLimit.LimitationType = LimitationTypes.accessory
                        oMinNotchLengthLimit.Message = "Grille Pattern Error:  You have selected a grille configuration that invalidates the Minimum Notch Length limitation.  Please adjust accordingly."
                        oMinNotchLengthLimit.ReferenceToSource = oW.Grillepattern
                        oW.LimitationErrors.Add(oMinNotchLengthLimit)
                        Exit For
                    End If
                End If
            Next i

        End If

        If dMinGrilleDistanceFromAirFrameToBar > 0 Then
        End If

        ' Hub size validation runs only when a grille pattern exists and its GPI is one of these
        ' two values. It runs whether or not the notch check found an error.
        If oW.Grillepattern IsNot Nothing AndAlso (oW.Grillepattern.GPI = 10 Or oW.Grillepattern.GPI = 1310) Then
            ValidateHubSize(oW, oGlass, GBBom)
        End If

    End Sub

    ''' <summary>
    ''' Builds the grille bar assembly for one glass. It exits early for glass-only units,
    ''' stand-alone component parts or glass without grilles. Otherwise it derives panel labels,
    ''' names the assembly from GrilleLocation, product material and back-end value, sorts the
    ''' parsed bars and dispatches to the vinyl, wood or purchased-part helpers. It finally may mark
    ''' the assembly as not included in the subunit.
    ''' </summary>
    Private Sub ReportGrilles(ByRef oW As WeltaRia.Window, _
                            ByVal oGlass As WeltaRia.Glass, _
                            ByVal GlassNum As Integer, _
                            ByVal GBBom() As GrilleBarBom, _
                            ByVal SurroundBom() As GrilleBarBom, _
                            ByVal GrilleLocation As GATypes, _
                            ByVal GrilleSettings As GrilleSettings)

        'Checks to see if Vinyl Product
        Dim isVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(oW)
        Dim StandAloneComponentPart As Boolean = CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(oW)


        Dim createNewAssembly As Boolean
        Dim addBomLevels As Boolean
        Dim glnum As Location

        Dim mainGrilleAssembly As MultilevelBom

        Dim hasGrilles As Boolean

        Dim barTypes As GrilleBarBom()


        'Right now grille bars assembly only needs a grille code.  It displays the same whether vinyl or wood or interior/exterior.
        'Description is either "Grille Bar" or "Interior/Exterior (Wood) Grille Bar"

        Dim backendVal As String = CSSharedFunctions.GetGrilleAppBackEndValue(oW.Grilleapp)

        'CaseNum 1695 If the Performance Divided Lites is purchased and available, then make sure it is accounted for in the BOM.
        If backendVal = "Performance Divided Lites" Then
            ' The back-end value is part of the assembly names below, so the long PDL name is
            ' shortened before any name is built.
            backendVal = "PDL"
        End If
        Dim unitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oW, "Unit", "Unit Type", True)

        ' This exit comes before any assembly is named or any bar is parsed, so nothing is added
        ' to the BOM for these units.
        If unitType = "Glass Only" Or StandAloneComponentPart Then 'PK-6973
            ' For Stand alone Component Part  Do NOT add Halo bar information in BOM .
            Exit Sub
        End If

        Dim attributeXML As String

        mainGrilleAssembly = New MultilevelBom()
        createNewAssembly = True
        addBomLevels = False
        ' glnum names vinyl and internal assemblies, while wood assemblies use panelLabel.
        glnum = GetGlassLocation(oW, oGlass)

        hasGrilles = GrilleSettings.HasGrilles

        'IMPORTANT:  This block assumes all glass part grilles are the same and as such we only need to display this once, otherwise each glass would display
        If Not hasGrilles Then Exit Sub


        ' The glass location string is the default label, kept when no panel or sash number below
        ' replaces it.
        Dim panelLabel As String = glnum.ToString()
        Dim panelLabelDisplay As String = ""
        'Get panel #
        Dim i As Integer = 0
        Dim goodPanel As Boolean = False
        Dim oSu As WeltaRia.AWindow
        Dim oG As WeltaRia.Glass

        ' The panel number is the 1-based position of the AWindow subunit whose glass list holds
        ' this exact glass object; matching uses Is, so equal but distinct objects do not count.
        For Each oSu In oW.SubUnits.GetByType(WeltaRia.SubUnitTypes.AWindow)
            i += 1
            For Each oG In oSu.glass
                If oG Is oGlass Then
                    goodPanel = True
                    Exit For
                End If
            Next
            If goodPanel Then Exit For
        Next
        ' When no subunit holds the glass, i has counted every subunit and is not used.
        If goodPanel Then
            panelLabelDisplay = "Panel " & CType(i, String)
            panelLabel = "P" & CType(i, String)
        Else
            'Get Panel number if transom frame is used.
            Dim panelNum As Integer = 0
            ' The fallback reads the panel count from the parent window set's "Number of Panels
            ' Wide" layout question, when one exists.
            If oW.ParentWindowset IsNot Nothing AndAlso oW.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then panelNum = CInt(oW.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue)
            If panelNum > 0 Then
                ' The glass is spread evenly over the panels: with 6 glass and 3 panels wide each
                ' panel holds 2, so GlassNum 3 gives Ceiling(3 / 2) = 2 and the label "P2".
                i = CInt(Math.Ceiling(GlassNum / (oW.glass.Count / panelNum)))
                panelLabelDisplay = "Panel " & CType(i, String)
                panelLabel = "P" & CType(i, String)
            Else
                ' With no panel count the display falls back to the glass number, while panelLabel
                ' keeps the location string unless the sash answer below is non-empty.
                panelLabelDisplay = "Panel " & CType(GlassNum, String)
                'Check for meeting rail (or Transom Frames ) PK-6950 added check for sash based on NSTF
                attributeXML = CSSharedFunctions.GetQuestionCurrentBackEndValue(oW, "Unit", "Number of Sash In Transom Frame", True)
                ' A non-empty "Number of Sash In Transom Frame" answer relabels the glass as a
                ' sash, numbered by its 1-based position in oW.glass.
                If attributeXML.Length > 0 Then
                    'This is a meeting rail with sash.  The panel is really a sash.
                    i = 0
                    For Each oG In oW.glass
                        i += 1
                        If oG Is oGlass Then
                            Exit For
                        End If
                    Next
                    panelLabel = "Sash " & CType(i, String)
                End If
            End If
        End If

        ' Assemblies for several glass or for the listed door types get a per-glass or per-panel
        ' prefix; single-glass units get none. Vinyl names use the location and add the back-end
        ' value only for Forgent. Non-vinyl names use panelLabel and also get Assembly Description
        ' and Panel Label instructions. Internal grilles never get instructions.
        Select Case GrilleLocation
            Case GATypes.Interior
                If oW.glass.Count > 1 Or oW.ProductType.ToString.Contains("MultiSlidingDoor") Or oW.ProductType.ToString.Contains("StileAndRailDoor") Or oW.ProductType.ToString.Contains("EntryDoor") Then
                    If isVinyl Then
                        Dim forgent As Boolean = CSSharedFunctions.CC_IsForgent(oW)
                        If forgent = True Then
                            mainGrilleAssembly = New MultilevelBom(glnum.ToString() & " Interior " & backendVal & " Bars", 1)
                        Else
                            mainGrilleAssembly = New MultilevelBom(glnum.ToString() & " Interior Grille Bars", 1)
                        End If
                    Else
                        mainGrilleAssembly = New MultilevelBom(panelLabel & " Interior " & backendVal & " Bars", 1)
                        ' "Wood Removable" is described as "Wood Grille Bars" rather than by its
                        ' back-end value, though the assembly name keeps the back-end value.
                        If Not backendVal = "Wood Removable" Then
                            AddNewAssemblyInstruction(mainGrilleAssembly, "Assembly Description", panelLabel & " Interior " & backendVal & " Bars")
                        Else
                            AddNewAssemblyInstruction(mainGrilleAssembly, "Assembly Description", panelLabel & " Interior Wood Grille Bars")
                        End If
                        AddNewAssemblyInstruction(mainGrilleAssembly, "Panel Label", panelLabelDisplay)

                    End If
                Else
                    mainGrilleAssembly = New MultilevelBom("Interior " & backendVal & " Bars", 1)
                    If Not isVinyl Then
                        If Not backendVal = "Wood Removable" Then
                            AddNewAssemblyInstruction(mainGrilleAssembly, "Assembly Description", "Interior " & backendVal & " Bars")
                        Else
                            AddNewAssemblyInstruction(mainGrilleAssembly, "Assembly Description", "Interior " & " Interior Wood Grille Bars")
                        End If
                        AddNewAssemblyInstruction(mainGrilleAssembly, "Panel Label", panelLabelDisplay)

                    End If
                End If
            Case GATypes.Exterior
                If oW.glass.Count > 1 Or oW.ProductType.ToString.Contains("MultiSlidingDoor") Or oW.ProductType.ToString.Contains("StileAndRailDoor") Or oW.ProductType.ToString.Contains("EntryDoor") Then
                    If isVinyl Then
                        Dim forgent As Boolean = CSSharedFunctions.CC_IsForgent(oW)
                        If forgent = True Then
                            mainGrilleAssembly = New MultilevelBom(glnum.ToString() & " Exterior " & backendVal & " Bars", 1)
                        Else
                            mainGrilleAssembly = New MultilevelBom(glnum.ToString() & " Exterior Grille Bars", 1)
                        End If
                    Else
                        mainGrilleAssembly = New MultilevelBom(panelLabel & " Exterior " & backendVal & " Bars", 1)
                        AddNewAssemblyInstruction(mainGrilleAssembly, "Assembly Description", panelLabel & " Exterior " & backendVal & " Bars")
                        AddNewAssemblyInstruction(mainGrilleAssembly, "Panel Label", panelLabelDisplay)
                    End If
                Else
                    mainGrilleAssembly = New MultilevelBom("Exterior " & backendVal & " Bars", 1)
                    If Not isVinyl Then
                        AddNewAssemblyInstruction(mainGrilleAssembly, "Assembly Description", "Exterior " & backendVal & " Bars")
                        AddNewAssemblyInstruction(mainGrilleAssembly, "Panel Label", panelLabelDisplay)
                    End If
                End If
            Case GATypes.Internal
                If oW.glass.Count > 1 Then
                    mainGrilleAssembly = New MultilevelBom(glnum.ToString() & " Internal Grilles", 1)
                Else
                    mainGrilleAssembly = New MultilevelBom("Internal Grilles", 1)
                End If
        End Select

        'Parse the data one bar per line
        barTypes = GBBom
        Dim grbString As New List(Of GrilleBarBom)
        Dim grbStringPart2 As New List(Of GrilleBarBom)

        Dim vertPartOfFloatingPiece As Boolean = False

        ' ParseGrilleBars returns the list used from here on, so the empty list created above only
        ' seeds the call.
        grbString = ParseGrilleBars(oW, GBBom, GrilleSettings, grbString, oGlass)
        'IMPORTANT - at this point grillxyz counts no longer maintains the individual bar type and x and y locations.  The data is one long string.

        Dim m As Integer
        Dim sortedGrbString As New List(Of GrilleBarBom)
        Dim currentPos_grbString As Integer, currentPos_sortedGrbString As Integer

        ' An insertion sort orders bars by BarType ascending, then StartY ascending, then StartX
        ' when StartY matches within 0.001. Each bar goes before the first sorted bar it precedes,
        ' so bars with equal keys keep their parsed order. Example: (type 1, Y 5, X 2) then (type
        ' 1, Y 5, X 1) ends with the X 1 bar first.
        For currentPos_grbString = 0 To grbString.Count - 1
            ' Defaulting to the current count appends the bar when no sorted entry ranks after it.
            m = sortedGrbString.Count
            If sortedGrbString.Count = 0 Then
            Else
                For currentPos_sortedGrbString = 0 To sortedGrbString.Count - 1
                    '*checking in order of bar type - lower bar type should go on top
                    '*checking by bar type and Y - lower bar with same type goes on top
                    '*checking by bar type, Y, X - further left bar with the same type and lower goes on top
                    If grbString(currentPos_grbString).BarType < sortedGrbString(currentPos_sortedGrbString).BarType _
                            OrElse (grbString(currentPos_grbString).BarType = sortedGrbString(currentPos_sortedGrbString).BarType AndAlso _
                                    Not SinglesAreEqual(CType(grbString(currentPos_grbString).StartY, Single), CType(sortedGrbString(currentPos_sortedGrbString).StartY, Single), 0.001) And _
                                    grbString(currentPos_grbString).StartY < sortedGrbString(currentPos_sortedGrbString).StartY) _
                            OrElse (grbString(currentPos_grbString).BarType = sortedGrbString(currentPos_sortedGrbString).BarType AndAlso _
                                    SinglesAreEqual(CType(grbString(currentPos_grbString).StartY, Single), CType(sortedGrbString(currentPos_sortedGrbString).StartY, Single), 0.001) And _
                                    grbString(currentPos_grbString).StartX < sortedGrbString(currentPos_sortedGrbString).StartX) Then
                        m = currentPos_sortedGrbString
                        Exit For
                    End If
                Next
            End If
            sortedGrbString.Insert(m, grbString(currentPos_grbString))
        Next
        ' The sorted order is copied back into grbString, which every helper below receives.
        grbString.Clear()
        grbString.AddRange(sortedGrbString)

        If createNewAssembly Then
            ' The glass subunit can be Nothing when no glass subunit holds this glass; it is
            ' passed on to the purchase checks as returned.
            Dim oSUforGlass As WeltaRia.AWindow = GetGlassSUforGlassObject(oW, oGlass)

            If isVinyl Then
                AddGrilleBOMAssemblies_VinylProducts(oW, oGlass, grbString, GrilleSettings, GrilleLocation, mainGrilleAssembly)
            Else
                Dim purchasedPDLInt_Window As Boolean = CSSharedFunctions.CC_PurchasedInteriorPDL(oSUforGlass)
                Dim purchasedPDLExt_Window As Boolean = CSSharedFunctions.CC_PurchasedExteriorPDL(oSUforGlass)
                Dim purchasedWoodGrillePart_Window As Boolean = CSSharedFunctions.CC_PurchasedGrille(oSUforGlass)

                'ticket 5807 only add  BOM assembly for grille bars if PDL not purchased for that location  
                If Not purchasedWoodGrillePart_Window And ((Not purchasedPDLInt_Window And GrilleLocation = GrilleAppQuestionFiltering_Grids.GATypes.Interior) _
                  Or (Not purchasedPDLExt_Window And GrilleLocation = GrilleAppQuestionFiltering_Grids.GATypes.Exterior)) Then
                    AddGrilleBOMAssemblies_GrilleBars_WoodProducts(oW, oGlass, grbString, GrilleSettings, GrilleLocation, mainGrilleAssembly)
                    ' Only the "Wood Removable" back-end value also adds the grille surround to
                    ' the same assembly.
                    If backendVal = "Wood Removable" Then
                        AddGrilleBOMAssemblies_GrilleSurround_WoodProducts(oW, oGlass, mainGrilleAssembly)
                    End If
                ElseIf purchasedWoodGrillePart_Window Then
                    'ticket PK-4345 add Purchased grille bars to BOM per glass after SKU is created 
                    'Ticket PK-5832
                    If oW.MultiLevelBOM IsNot Nothing AndAlso Not oW.MultiLevelBOM.Count = 0 AndAlso mainGrilleAssembly IsNot Nothing Then

                        ' For purchased parts the assembly is attached directly to the first
                        ' top-level BOM entry, and only when that list exists and is not empty.
                        oW.MultiLevelBOM(0).Add(mainGrilleAssembly)

                    End If
                    AddPurchasedWoodGrillePartAndInstructions(oW, oGlass, mainGrilleAssembly)

                ElseIf (purchasedPDLInt_Window And GrilleLocation = GrilleAppQuestionFiltering_Grids.GATypes.Interior) Or (purchasedPDLExt_Window And GrilleLocation = GrilleAppQuestionFiltering_Grids.GATypes.Exterior) Then
                    'For bug PK-7444, add PDL code
                    'Ticket PK-5832
                    If oW.MultiLevelBOM IsNot Nothing AndAlso Not oW.MultiLevelBOM.Count = 0 AndAlso mainGrilleAssembly IsNot Nothing Then

                        oW.MultiLevelBOM(0).Add(mainGrilleAssembly)

                    End If
                    ' The location picks the interior or exterior PDL helper; this branch is
                    ' reached only for those two locations.
                    If GrilleLocation = GrilleAppQuestionFiltering_Grids.GATypes.Interior Then
                        AddPurchasedInteriorPDLPartAndInstructions(oW, oGlass, mainGrilleAssembly, "Interior")
                    Else
                        AddPurchasedExteriorPDLPartAndInstructions(oW, oGlass, mainGrilleAssembly, "Exterior")
                    End If

                End If
            End If

            Dim componentPart As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oW, "Unit", "Component Part", True)
            Dim replacementcomponentpart As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oW, "Unit", "Replacement Component Part", True)
            Dim answer2 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oW, "Unit", "For Which Unit", True)

            ' An empty "Component Part" answer falls back to "Replacement Component Part", so
            ' either question can drive the check below.
            If componentPart = "" Then
                componentPart = replacementcomponentpart
            End If
            ' The assembly is flagged as not included when the subunit's grille is not included,
            ' or when the ordered component part is the opposite side's bars, judged by the
            ' assembly name.
            If Not CSSharedFunctions.CC_IsSubUnitIncludedGrille(oSUforGlass) Then
                AddNewAssemblyInstruction(mainGrilleAssembly, "Is Subunit Included", "False")
            ElseIf (componentPart = "Interior Bars" And mainGrilleAssembly.Name.Contains("Exterior")) Or (componentPart = "Exterior Bars" And mainGrilleAssembly.Name.Contains("Interior")) Then
                AddNewAssemblyInstruction(mainGrilleAssembly, "Is Subunit Included", "False")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the first subunit from FindSubUnits with type "Glass" whose glass list holds this
    ''' exact glass object, matched with Is; returns Nothing when none does.
    ''' </summary>
    Private Function GetGlassSUforGlassObject(ByVal oWindow As WeltaRia.AWindow, ByVal oGlass As WeltaRia.Glass) As WeltaRia.AWindow
        Dim lstAWindows As List(Of WeltaRia.AWindow) = FindSubUnits(oWindow, "Glass")
        Dim oGlassSU As WeltaRia.AWindow

        For Each oGlassSU In lstAWindows

            For Each oG As WeltaRia.Glass In oGlassSU.glass
                If oG Is oGlass Then Return oGlassSU
            Next

        Next

        Return Nothing
    End Function

#End Region

End Class
