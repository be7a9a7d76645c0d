' Turns a window's configuration answers into grille bill-of-materials data for wood products. One
' function picks a grille surround profile code from the unit's shape flags and question answers.
' One sub builds a single PVC PDL bar grid part with color, finish and bar-profile instructions,
' puts it in a grille assembly and hangs that assembly on the window's first multilevel BOM entry.
' Private helpers label bars by type and running count, merge identical PDL bar parts into one
' line with summed quantity and value, and give a counted number of horizontal and vertical bars a
' special cope angle chosen from sash material and glazing bead. The merge only marks absorbed
' parts with a "RemoveAssembly" instruction, so that marker must be in place before the part list
' reaches the BillOfMaterials filter call at its end.
Imports WeltaRia.PKLibrary.ParadigmPlusModelAssemblies
Imports WeltaRia.PKLibrary.CommonLibraryConstants
Imports WeltaRia.PKLibrary.ModelingConstants
Imports WeltaRia.PKLibrary.CustomerSpecificConstants
Imports WeltaRia.PKLibrary.WindowCommonConstants

Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits VSAPKLibrary

#Region "Grille Gold Functions"
#Region "Wood Funtions"
    ''' <summary>
    ''' Returns a profile code as a string. The result starts at a default, and the first matching
    ''' branch of one If/ElseIf chain replaces it, so branch order decides ties between shape and
    ''' model rules.
    ''' </summary>
    Public Function GetGrilleSurroundProfile_WoodProducts(ByVal oWindow As Window) As String
        Dim strGrilleSurroundProfile As String
        Dim strUnitType As String
        Dim strPanelStyle As String
        Dim strModelType As String
        Dim strGlazing As String
        Dim strGlazingMaterial As String
        Dim strGlassThickness As String
        Dim strGlazingBead As String

        ' Shape flags are computed once up front and only read by the branch tests below.
        Dim bIsSlidingDoor As Boolean = CC_IsSlidingDoor(oWindow)
        Dim bIsDoubleHung As Boolean = CC_IsDoubleHung(oWindow)
        Dim bIsSingleHung As Boolean = CC_IsSingleHung(oWindow)
        Dim bIsDoubleSlider As Boolean = CC_IsDoubleSlider(oWindow)
        Dim bIsSingleSlider As Boolean = CC_IsSingleSlider(oWindow)
        Dim bIsTripleSlider As Boolean = CC_IsTripleSlider(oWindow)
        Dim bIsSashKit As Boolean = CC_IsSashKit(oWindow)
        Dim bIsPocketWindow As Boolean = CC_IsPocketWindow(oWindow)

        ' Each answer is read as its back-end value. Note that strPanelStyle holds the "Frame
        ' Type" answer and strUnitType holds the "Vintage" answer, which is read through
        ' CommonConstants rather than the inherited overload.
        strModelType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
        strUnitType = CommonConstants.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True)
        strPanelStyle = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True)
        strGlazing = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)
        strGlazingMaterial = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True)
        strGlassThickness = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness", True)
        strGlazingBead = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glazing Bead", True)

        ' Default kept when no branch below matches, for example a casement-style unit whose
        ' frame, model and glazing answers hit none of the tests.
        strGrilleSurroundProfile = "5801"

        ' Frame type is tested before any shape, so a double hung whose Frame Type contains
        ' "Direct Set" gets 5826, not 5802.
        If strPanelStyle.Contains("Direct Set") Then
            strGrilleSurroundProfile = "5826"
        ElseIf bIsDoubleHung Or bIsSingleHung Or bIsDoubleSlider Or bIsTripleSlider Or bIsSashKit Or bIsPocketWindow Then
            ' Hung, slider, sash kit and pocket units get 5802 only for the listed models. An
            ' empty model qualifies only for a pocket window, so an empty-model double hung keeps
            ' 5801 and never falls through to the later branches.
            If (strModelType = "Traditional") Or (strModelType = "Sterling") Or (strModelType = "XL Sterling") Or (strModelType = "Royal") Or (strModelType = "Elite") Or (strModelType = "" And bIsPocketWindow) Then
                strGrilleSurroundProfile = "5802"
            End If
        ElseIf bIsSlidingDoor Then
            ' Sliding doors other than Viewport get 5807 only when Vintage is empty or one of the
            ' listed values. Any other vintage, or a Viewport model, keeps 5801.
            If (strModelType <> "Viewport") Then
                If (strUnitType = "" Or strUnitType = "#407" Or strUnitType = "#217" Or strUnitType = "Current Construction" Or strUnitType = "#218 Lock Location" Or strUnitType = "#418" Or strUnitType = "#918" Or strUnitType = "#220" Or strUnitType = "Pre-#220") Then
                    strGrilleSurroundProfile = "5807"
                End If
            End If
        ElseIf ((strGlazingMaterial = "Single Glazed" Or strGlazingMaterial = "No Glass - Open for Single Glazed") And (strGlazingBead = "Impact" Or strGlazingBead = "Secure Glazed")) Or _
        (strModelType.Contains("XL Crank Out") Or strModelType.Contains("EP")) And (strGlassThickness <> "Triple Glazed") Then
            ' Reached only when none of the earlier flags matched. Because And binds tighter than
            ' Or, the test reads (single glazed or open for single glazed, with an Impact or
            ' Secure Glazed bead) Or (model containing "XL Crank Out" or "EP" with thickness not
            ' "Triple Glazed"). So an "EP" model with Triple Glazed thickness and double glazing
            ' keeps 5801.
            strGrilleSurroundProfile = "5806"
        End If
        Return strGrilleSurroundProfile
    End Function

    ''' <summary>
    ''' Builds one PVC PDL bar grid part for the given grille location and adds it to
    ''' oGrilleAssembly. Assembly-level instructions are written only when missing, so the first
    ''' call for an assembly sets them and later calls leave them as they are. The exception is the
    ''' template placeholder, which is added on every call.
    ''' </summary>
    Public Sub AddGrilleBOMAssemblies_PVCPDLBarGrid_WoodProducts(ByVal oWindow As Window, ByVal oGlass As Glass, ByVal GBArrayList As List(Of GrilleBarBom), ByVal GrilleSettings As GrilleSettings, ByVal GrilleLocation As GATypes, ByVal oGrilleAssembly As CommonLibrary.MultilevelBom)
        Dim strProfile As String
        Dim oPart As New CommonLibrary.MultilevelBomPart("PVCPDLBarGrid", 1)
        Dim strColor As String
        Dim strInteriorColor As String
        Dim strInteriorSashColor As String
        Dim strGlazingBeadColor As String

        Dim strExteriorColor As String
        Dim strExteriorSashColor As String
        Dim strWoodProductsType As String

        Dim strInteriorFinish As String
        Dim strExteriorFinish As String
        Dim strInteriorSashFinish As String
        Dim strExteriorSashFinish As String

        Dim bIsWoodProductsCraftsman As Boolean
        Dim strGrilleInteriorBarProfile As String

        ' The enum name prefixes the description, so an interior grid reads "Interior PVC PDL Bar
        ' Grid".
        oPart.Description = GrilleLocation.ToString & " PVC PDL Bar Grid"
        AddNewPartInstruction(oPart, "Quantity", 1)
        AddNewPartInstruction(oPart, "Part Type", "PVC PDL Bar Grid")
        AddNewPartInstruction(oPart, "Part Class", "PVC")
        AddNewPartInstruction(oPart, "Bar Location", GrilleLocation.ToString)

        ' The "Wire Brushed Panel" answer decides which location writes that assembly instruction:
        ' "Interior Side" or "Exterior Side" matches one branch, and "Both Sides" matches
        ' whichever location is processed first.
        strGlazingBeadColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Wire Brushed Panel", True)

        If GrilleLocation = GATypes.Interior Then

            ' Color falls back through three answers: divided lite bar color, then interior sash
            ' color, then interior color. The first non-empty one wins, and it may still end up
            ' empty.
            strInteriorColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Divided Lite Bar Color")
            strColor = strInteriorColor
            If strInteriorColor = "" Then
                strInteriorSashColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Sash Color")
                strColor = strInteriorSashColor
                If strInteriorSashColor = "" Then
                    strInteriorColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Color")
                    strColor = strInteriorColor
                End If
            End If


            ' Finish falls back from interior sash finish to interior finish, and both variables
            ' end up holding the same value.
            strInteriorSashFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Sash Finish")
            strInteriorFinish = strInteriorSashFinish

            If strInteriorSashFinish = "" Then
                strInteriorFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish")
                strInteriorSashFinish = strInteriorFinish
            End If

            ' Color and finish are joined with a space, so color "X" with finish "Y" gives "X Y".
            ' An empty color gives just "Y", and an empty finish leaves the color unchanged.
            If (Not strInteriorSashFinish = "") And (Not strColor = "") Then
                strColor = strColor & " " & strInteriorSashFinish
            ElseIf (Not strInteriorSashFinish = "") And (strColor = "") Then
                strColor = strInteriorSashFinish
            End If

            ' The part always gets this combined color. The assembly copy is written only if no
            ' "Interior Color" instruction exists yet.
            AddNewPartInstruction(oPart, "Color", strColor)
            'Add Assembly Level Color Material Finish
            If oGrilleAssembly.Instructions("Interior Color") Is Nothing Then AddNewAssemblyInstruction(oGrilleAssembly, "Interior Color", strColor)
            ' A grid processed later for the other side finds this instruction already present and
            ' does not add it again.
            If oGrilleAssembly.Instructions("Wire Brushed Panel") Is Nothing And (strGlazingBeadColor = "Interior Side" Or strGlazingBeadColor = "Both Sides") Then AddNewAssemblyInstruction(oGrilleAssembly, "Wire Brushed Panel", strGlazingBeadColor)

            ' "Beveled" is used when the window has no grille app. Otherwise the grille app's own
            ' "Bar Profile - Interior" answer replaces it.
            strGrilleInteriorBarProfile = "Beveled"
            If Not oWindow.Grilleapp Is Nothing Then
                strGrilleInteriorBarProfile = GetQuestionCurrentBackEndValue(oWindow.Grilleapp.Questions("Bar Profile - Interior"), True)
            End If

            AddNewPartInstruction(oPart, "Bar Profile - Interior", strGrilleInteriorBarProfile)
            'Add Bar Profile
            If oGrilleAssembly.Instructions("Bar Profile - Interior") Is Nothing Then AddNewAssemblyInstruction(oGrilleAssembly, "Bar Profile - Interior", strGrilleInteriorBarProfile)

        ElseIf GrilleLocation = GATypes.Exterior Then

            ' Exterior color depends on the sash finish. A finish containing "Primed" is used as
            ' is, "Unfinished" becomes "Primed", and "K-Kron2" is prefixed with a color. Any other
            ' finish leaves the color empty.
            strExteriorColor = ""
            strExteriorSashFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Finish")
            If strExteriorSashFinish.Contains("Primed") Then
                strExteriorColor = strExteriorSashFinish
            ElseIf strExteriorSashFinish = "Unfinished" Then
                strExteriorColor = "Primed"
            ElseIf strExteriorSashFinish = "K-Kron2" Then
                ' For K-Kron2 the exterior color is tried first, then the sash color. If both are
                ' empty, the result is " K-Kron2" with a leading space.
                strExteriorFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color")
                strExteriorColor = strExteriorFinish & " " & strExteriorSashFinish
                If strExteriorFinish = "" Then
                    strExteriorSashColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Color")
                    strExteriorColor = strExteriorSashColor & " " & strExteriorSashFinish
                End If
            End If
            ' Can be an empty string when the finish matched none of the cases above.
            AddNewPartInstruction(oPart, "Color", strExteriorColor)
            'Add Assembly Level Color Material Finish
            If oGrilleAssembly.Instructions("Exterior Color") Is Nothing Then AddNewAssemblyInstruction(oGrilleAssembly, "Exterior Color", strExteriorColor)
            If oGrilleAssembly.Instructions("Wire Brushed Panel") Is Nothing And (strGlazingBeadColor = "Exterior Side" Or strGlazingBeadColor = "Both Sides") Then AddNewAssemblyInstruction(oGrilleAssembly, "Wire Brushed Panel", strGlazingBeadColor)

            ' The model answer is read again here only to flag Craftsman units for the bar-profile
            ' choice below.
            strWoodProductsType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
            bIsWoodProductsCraftsman = strWoodProductsType = "Craftsman"

            'Add Bar Profile
            If oGrilleAssembly.Instructions("Bar Profile - Interior") Is Nothing Then
                ' Exterior grids still set the interior bar profile on the assembly when
                ' absent. Craftsman models with a grille app take its answer; all others get
                ' Beveled.
                If bIsWoodProductsCraftsman And Not oWindow.Grilleapp Is Nothing Then
                    strProfile = GetQuestionCurrentBackEndValue(oWindow.Grilleapp.Questions("Bar Profile - Interior"), True)
                    AddNewAssemblyInstruction(oGrilleAssembly, "Bar Profile - Interior", strProfile)
                Else
                    AddNewAssemblyInstruction(oGrilleAssembly, "Bar Profile - Interior", "Beveled")
                End If
            End If
        End If

        ' The variable is reused to carry the bar material, so every part gets "PVC" whatever
        ' interior finish was read earlier.
        strInteriorFinish = "PVC"

        'Add question equipment level question instructions

        AddNewPartInstruction(oPart, "Bar Material", strInteriorFinish)

        'Tape needs to be added always
        If oGrilleAssembly.Instructions("Bar Tape Color") Is Nothing Then
            Dim strPDLBarTapeColor As String
            ' The tape color comes from the shared CustomString routine named
            ' "ReturnPDLBarTapeColor", and it is added only once per assembly.
            strPDLBarTapeColor = CSSharedFunctions.CustomString("ReturnPDLBarTapeColor", Nothing, oWindow)
            AddNewAssemblyInstruction(oGrilleAssembly, "Bar Tape Color", strPDLBarTapeColor)
        End If

        'Place holder for the Grille Bar Template
        AddNewAssemblyInstruction(oGrilleAssembly, "Grille Bar Template #", "???")

        ' The part is added after all its instructions are set.
        oGrilleAssembly.Parts.Add(oPart)

        ' The assembly is linked to the window only through the first entry of its MultiLevelBOM.
        ' With no list or an empty list, the part stays only in the assembly.
        If Not oWindow.MultiLevelBOM Is Nothing Then
            If oWindow.MultiLevelBOM.Count > 0 Then oWindow.MultiLevelBOM.Item(0).Add(oGrilleAssembly)
        End If
    End Sub

    ''' <summary>
    ''' Labels oBar with a type letter plus its position among bars of the same type, counted in
    ''' list order. For bars [H, V, H], the third bar gets "H2". Bar types not listed get "U". The
    ''' bar is found by reference, so if it is not in oAllBars no label is added.
    ''' </summary>
    Private Sub AddBarLabelInstruction(ByVal oWindow As AWindow, ByVal oGlass As Glass, ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal oAllBars As List(Of GrilleBarBom), ByVal oBar As GrilleBarBom)
        Dim i As Integer
        Dim iCount As Integer = 0
        Dim oThisBar As GrilleBarBom
        Dim strBarLabel As String

        For i = 0 To oAllBars.Count - 1
            oThisBar = oAllBars(i)
            ' The count is raised before the identity test, so the target bar counts itself and
            ' the first bar of a type gets 1.
            If oThisBar.BarType = oBar.BarType Then iCount += 1
            If oThisBar Is oBar Then
                strBarLabel = "U"
                Select Case oBar.BarType
                    Case GrilleBarTypes.Horizontal
                        strBarLabel = "H"
                    Case GrilleBarTypes.Vertical
                        strBarLabel = "V"
                    Case GrilleBarTypes.RadiusCircle
                        strBarLabel = "R"
                    Case GrilleBarTypes.Hub
                        strBarLabel = "HUB"
                    Case GrilleBarTypes.Ogee
                        strBarLabel = "O"
                    Case GrilleBarTypes.SpleetBar
                        strBarLabel = "S"
                End Select
                AddNewPartInstruction(oPart, "Bar Label", strBarLabel & iCount)
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Merges PDL bar parts that match on profile, orientation, cut length, cope angles, cut angles
    ''' and connections, all compared as strings. Each surviving part absorbs later matches, gets
    ''' their quantity and value, and receives a sequential Match Bars ID from 1. Absorbed parts are
    ''' only marked, not removed here.
    ''' </summary>
    Private Sub GroupPDLBarPartsByProfileOrientationLength(ByVal oPDLAssembly As CommonLibrary.MultilevelBom)
        ' Only the instruction's name is looked up to mark absorbed parts; its value is never
        ' compared.
        Dim oRemoveAssembly As New CommonLibrary.MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        Dim iBarCount As Integer = 1

        For Each oPart1 As TormeVex.MultilevelBomPart In oPDLAssembly.Parts
            ' Parts already marked by an earlier pass are skipped, so each part is absorbed at
            ' most once.
            If oPart1.Instructions(oRemoveAssembly.Name) Is Nothing Then
                ' Parts without a numeric Quantity are neither merged into nor given a Match Bars
                ' ID.
                If Not oPart1.Instructions("Quantity") Is Nothing AndAlso IsNumeric(oPart1.Instructions("Quantity").Value) Then
                    Dim dblPart1Quantity As Single = oPart1.Instructions("Quantity").Value
                    Dim dblPart1Value As Single = oPart1.Value

                    Dim strPart1Profile As String = GetInstructionValues(oPart1.Instructions("Profile"))
                    Dim strPart1Orientation As String = GetInstructionValues(oPart1.Instructions("Part Orientation"))
                    Dim strPart1Length As String = GetInstructionValues(oPart1.Instructions("Cut Length"))
                    Dim strPart1CopeAngleA As String = GetInstructionValues(oPart1.Instructions("Cope Angle 1"))
                    Dim strPart1CopeAngleB As String = GetInstructionValues(oPart1.Instructions("Cope Angle 2"))
                    Dim strPart1CutAngleA As String = GetInstructionValues(oPart1.Instructions("Cut Angle 1"))
                    Dim strPart1CutAngleB As String = GetInstructionValues(oPart1.Instructions("Cut Angle 2"))
                    Dim strPart1ConnectionA As String = GetInstructionValues(oPart1.Instructions("Connection 1"))
                    Dim strPart1ConnectionB As String = GetInstructionValues(oPart1.Instructions("Connection 2"))
                    Dim strPart1BarLabel As String = GetInstructionValues(oPart1.Instructions("Bar Label"))

                    For Each oPart2 As TormeVex.MultilevelBomPart In oPDLAssembly.Parts
                        If Not oPart2 Is oPart1 AndAlso oPart2.Instructions(oRemoveAssembly.Name) Is Nothing Then
                            Dim dblPart2Qty As Single = GetInstructionValues_Numeric(oPart2.Instructions("Quantity"))
                            Dim varPart2Profile = GetInstructionValues(oPart2.Instructions("Profile"))
                            Dim varPart2Orientation = GetInstructionValues(oPart2.Instructions("Part Orientation"))
                            Dim varPart2Length = GetInstructionValues(oPart2.Instructions("Cut Length"))
                            Dim strPart2CopeAngleA As String = GetInstructionValues(oPart2.Instructions("Cope Angle 1"))
                            Dim strPart2CopeAngleB As String = GetInstructionValues(oPart2.Instructions("Cope Angle 2"))
                            Dim strPart2CutAngleA As String = GetInstructionValues(oPart2.Instructions("Cut Angle 1"))
                            Dim strPart2CutAngleB As String = GetInstructionValues(oPart2.Instructions("Cut Angle 2"))
                            Dim strPart2ConnectionA As String = GetInstructionValues(oPart2.Instructions("Connection 1"))
                            Dim strPart2ConnectionB As String = GetInstructionValues(oPart2.Instructions("Connection 2"))
                            Dim strPart2BarLabel As String = GetInstructionValues(oPart2.Instructions("Bar Label"))

                            ' Cope angles match in either order, so part1 with "A"/"B" matches
                            ' part2 with "B"/"A". Cut angles and connections must match end for
                            ' end.
                            If (varPart2Profile = strPart1Profile) AndAlso (varPart2Orientation = strPart1Orientation) AndAlso
                            (varPart2Length = strPart1Length) AndAlso
                            ((strPart2CopeAngleA = strPart1CopeAngleA And strPart2CopeAngleB = strPart1CopeAngleB) Or (strPart2CopeAngleA = strPart1CopeAngleB And strPart2CopeAngleB = strPart1CopeAngleA)) AndAlso
                            strPart2CutAngleA = strPart1CutAngleA AndAlso
                            strPart2CutAngleB = strPart1CutAngleB AndAlso
                            strPart2ConnectionA = strPart1ConnectionA AndAlso
                            strPart2ConnectionB = strPart1ConnectionB Then

                                ' Merging quantities 2 and 3 gives 5. The absorbed part is marked
                                ' so neither loop uses it again.
                                dblPart1Quantity += dblPart2Qty
                                dblPart1Value += oPart2.Value
                                oPart2.Instructions.Add(oRemoveAssembly)

                                'Bar Label
                                If Not oPart1.Instructions("Bar Label") Is Nothing Then
                                    Dim oBarLabelInst As CommonLibrary.MultilevelBomInstruction = oPart1.Instructions("Bar Label")
                                    ' Labels accumulate, so merging "H1" and "H2" gives "H1,H2".
                                    ' This happens only if part1 already has a Bar Label
                                    ' instruction.
                                    oBarLabelInst.Value &= "," & strPart2BarLabel
                                End If
                            End If
                        End If
                    Next

                    'Update Quantity to Include all of the Combined Bars
                    oPart1.Instructions("Quantity").Value = dblPart1Quantity
                    oPart1.Value = dblPart1Value
                    ' IDs follow the order of surviving parts, starting at 1.
                    AddNewPartInstruction(oPart1, "Match Bars ID", iBarCount)
                    iBarCount += 1
                End If
            End If
        Next

        ' The part list is handed by class and function name to the library's
        ' FilterMultiLevelBOMPartList routine, after all marks are set.
        LibraryObject.RunPKLibraryClassFunction(240, "BillOfMaterials", "FilterMultiLevelBOMPartList", New Object() {oPDLAssembly.Parts})
    End Sub

    ''' <summary>
    ''' Gives the counted number of horizontal and vertical bars the special cope angle,
    ''' splitting a part when its quantity exceeds the number still needed.
    ''' </summary>
    Private Sub SplitBarsInAssemblyWithDifferentCopeAngles(ByVal oWindow As AWindow, ByVal oGlass As Glass, ByVal oPDLAssembly As TormeVex.MultilevelBom, ByVal sBarThickness1 As Single, ByVal sBarThickness2 As Single)
        'These bars are required so they will be added to the end
        Dim strCopeAnglesOnSpecialBar As String = GetSpecialCopeAnglesForBarToSash(oWindow, oPDLAssembly)
        ' "N/A" means no special cope angle applies, and then the assembly is left entirely
        ' unchanged.
        If strCopeAnglesOnSpecialBar <> "N/A" Then
            Dim oAdditionalPDLBarsList As New CommonLibrary.MultilevelBomPartList
            Dim bIsVerticalBarsRunThroughHorizontal As Boolean
            ' When vertical bars run through horizontals, twice as many horizontal bars need the
            ' special angle.
            bIsVerticalBarsRunThroughHorizontal = CheckIfVerticalBarsRunThroughHorizontal(oWindow, oGlass, sBarThickness1, sBarThickness2)

            Dim dblNumberWide As Single = 0
            Dim dblNumberHigh As Single = 0

            ' A missing Number Wide or Number High leaves 0, so the needed count becomes negative
            ' and the matching orientation is skipped by the greater-than-zero tests below.
            If Not oGlass.Questions("Number Wide") Is Nothing Then dblNumberWide = oGlass.Questions("Number Wide").CurrentFloatValue
            If Not oGlass.Questions("Number High") Is Nothing Then dblNumberHigh = oGlass.Questions("Number High").CurrentFloatValue

            'Get Horizontal Bars
            Dim dblHorizontalBarCount As Single = 0
            Dim dblVerticalBarCount As Single = 0
            ' The total quantity per orientation, summed over all parts, caps how many bars can
            ' receive the angle.
            For Each oBarPart As TormeVex.MultilevelBomPart In oPDLAssembly.Parts
                If GetInstructionValues(oBarPart.Instructions("Part Orientation")) = "Horizontal" Then
                    dblHorizontalBarCount += GetInstructionValues_Numeric(oBarPart.Instructions("Quantity"))
                ElseIf GetInstructionValues(oBarPart.Instructions("Part Orientation")) = "Vertical" Then
                    dblVerticalBarCount += GetInstructionValues_Numeric(oBarPart.Instructions("Quantity"))
                End If
            Next

            ' Example: Number High 3 needs 2 horizontal bars, or 4 when verticals run through,
            ' capped at the counted horizontal total.
            Dim dblQtyNeededForHorizontalBarsWithCopeAngle As Single = dblNumberHigh - 1

            If bIsVerticalBarsRunThroughHorizontal Then
                dblQtyNeededForHorizontalBarsWithCopeAngle = (dblNumberHigh - 1) * 2
            End If

            If dblQtyNeededForHorizontalBarsWithCopeAngle > dblHorizontalBarCount Then dblQtyNeededForHorizontalBarsWithCopeAngle = dblHorizontalBarCount

            ' Vertical need is (Number Wide − 1) × 2 whether or not verticals run through. For
            ' example, Number Wide 4 needs 6, capped at the counted vertical total.
            Dim dblQtyNeededForVerticalBarsWithCopeAngle As Single = (dblNumberWide - 1) * 2

            If bIsVerticalBarsRunThroughHorizontal Then
                dblQtyNeededForVerticalBarsWithCopeAngle = (dblNumberWide - 1) * 2
            End If

            If dblQtyNeededForVerticalBarsWithCopeAngle > dblVerticalBarCount Then dblQtyNeededForVerticalBarsWithCopeAngle = dblVerticalBarCount

            'Change the Cope Angles to the Special Part (don't worry about CutAngle or ConnectionType at this point)
            Dim strCorrectedCopeAngle As String = strCopeAnglesOnSpecialBar
            ' Trailing side words are stripped, so "38 Exterior" becomes "38" and "90 Interior"
            ' becomes "90". Replace removes every occurrence of the word, not only the trailing
            ' one.
            If strCorrectedCopeAngle.EndsWith(" Exterior") Then
                strCorrectedCopeAngle = strCorrectedCopeAngle.Replace(" Exterior", "")
            End If

            If strCorrectedCopeAngle.EndsWith(" Interior") Then
                strCorrectedCopeAngle = strCorrectedCopeAngle.Replace(" Interior", "")
            End If

            For Each oBarPart As TormeVex.MultilevelBomPart In oPDLAssembly.Parts
                ' Only parts carrying both cope angles and a Quantity are considered. All others
                ' are left untouched, including by the suffix stripping at the end of this loop.
                If oBarPart.Instructions("Cope Angle 1") IsNot Nothing And oBarPart.Instructions("Cope Angle 2") IsNot Nothing And oBarPart.Instructions("Quantity") IsNot Nothing Then
                    Dim strBarOrientation As String = GetInstructionValues(oBarPart.Instructions("Part Orientation"))

                    If strBarOrientation = "Horizontal" And dblQtyNeededForHorizontalBarsWithCopeAngle > 0 Then
                        ' Horizontal parts draw on the quantity still needed. A part no larger
                        ' than it gets the special angle on both ends; otherwise the remaining
                        ' needed quantity is split off that same part.
                        If GetInstructionValues_Numeric(oBarPart.Instructions("Quantity")) <= dblQtyNeededForHorizontalBarsWithCopeAngle Then
                            dblQtyNeededForHorizontalBarsWithCopeAngle -= GetInstructionValues_Numeric(oBarPart.Instructions("Quantity"))
                            oBarPart.Instructions("Cope Angle 1").Value = strCorrectedCopeAngle
                            oBarPart.Instructions("Cope Angle 2").Value = strCorrectedCopeAngle
                        Else
                            'Copy Part
                            Dim oPart As TormeVex.MultilevelBomPart = CopyBOMParts(New TormeVex.MultilevelBomPart, oBarPart)
                            'Remove Needed Qty
                            oPart.Instructions("Quantity").Value = dblQtyNeededForHorizontalBarsWithCopeAngle
                            ' The copy takes exactly the remaining needed quantity. Only its Cope
                            ' Angle 1 is changed, and its Cope Angle 2 keeps the source value it
                            ' had before the stripping below.
                            oPart.Value = dblQtyNeededForHorizontalBarsWithCopeAngle
                            'Add Cope Angles To New Part
                            oPart.Instructions("Cope Angle 1").Value = strCorrectedCopeAngle
                            'add to list
                            If Not oPart.Instructions("Match Bars ID") Is Nothing Then
                                ' Copies get Match Bars ID 100 only when the copied part already
                                ' carries that instruction.
                                oPart.Instructions("Match Bars ID").Value = 100
                            End If
                            ' Copies are held in a separate list and appended after the loop, so
                            ' this loop never visits a part it created.
                            oAdditionalPDLBarsList.Add(oPart)
                            'subtract to other part
                            oBarPart.Instructions("Quantity").Value = CDbl(oBarPart.Instructions("Quantity").Value) - dblQtyNeededForHorizontalBarsWithCopeAngle
                            oBarPart.Value = CDbl(oBarPart.Instructions("Quantity").Value)
                            dblQtyNeededForHorizontalBarsWithCopeAngle = 0
                        End If
                    ElseIf strBarOrientation = "Vertical" And dblQtyNeededForVerticalBarsWithCopeAngle > 0 Then
                        ' Vertical parts follow the same rule as horizontal ones, using the
                        ' vertical needed count.
                        If GetInstructionValues_Numeric(oBarPart.Instructions("Quantity")) <= dblQtyNeededForVerticalBarsWithCopeAngle Then
                            dblQtyNeededForVerticalBarsWithCopeAngle -= GetInstructionValues_Numeric(oBarPart.Instructions("Quantity"))
                            oBarPart.Instructions("Cope Angle 1").Value = strCorrectedCopeAngle
                            oBarPart.Instructions("Cope Angle 2").Value = strCorrectedCopeAngle
                        Else
                            'Copy Part
                            Dim oPart As TormeVex.MultilevelBomPart = CopyBOMParts(New TormeVex.MultilevelBomPart, oBarPart)
                            'Remove Needed Qty
                            oPart.Instructions("Quantity").Value = dblQtyNeededForVerticalBarsWithCopeAngle
                            oPart.Value = dblQtyNeededForVerticalBarsWithCopeAngle
                            'Add Cope Angles To New Part
                            oPart.Instructions("Cope Angle 1").Value = strCorrectedCopeAngle
                            If Not oPart.Instructions("Match Bars ID") Is Nothing Then
                                oPart.Instructions("Match Bars ID").Value = 100
                            End If
                            oAdditionalPDLBarsList.Add(oPart)
                            'subtract to other part
                            oBarPart.Instructions("Quantity").Value = CDbl(oBarPart.Instructions("Quantity").Value) - dblQtyNeededForVerticalBarsWithCopeAngle
                            oBarPart.Value = CDbl(oBarPart.Instructions("Quantity").Value)
                            dblQtyNeededForVerticalBarsWithCopeAngle = 0
                        End If
                    End If
                    ' Every considered part, changed or not, loses a trailing " Exterior" or "
                    ' Interior" on both cope angles, so "45 Interior" becomes "45".
                    If oBarPart.Instructions("Cope Angle 1").Value.EndsWith(" Exterior") Then
                        oBarPart.Instructions("Cope Angle 1").Value = oBarPart.Instructions("Cope Angle 1").Value.Replace(" Exterior", "")
                    End If

                    If oBarPart.Instructions("Cope Angle 1").Value.EndsWith(" Interior") Then
                        oBarPart.Instructions("Cope Angle 1").Value = oBarPart.Instructions("Cope Angle 1").Value.Replace(" Interior", "")
                    End If

                    If oBarPart.Instructions("Cope Angle 2").Value.EndsWith(" Exterior") Then
                        oBarPart.Instructions("Cope Angle 2").Value = oBarPart.Instructions("Cope Angle 2").Value.Replace(" Exterior", "")
                    End If

                    If oBarPart.Instructions("Cope Angle 2").Value.EndsWith(" Interior") Then
                        oBarPart.Instructions("Cope Angle 2").Value = oBarPart.Instructions("Cope Angle 2").Value.Replace(" Interior", "")
                    End If
                End If
            Next

            'If AdditionalPDLBarsList Count > 0 Add Parts to oPDLAssembly
            For Each oAdditionalBarPart As CommonLibrary.MultilevelBomPart In oAdditionalPDLBarsList
                ' Added copies land after all existing parts, and the grouping IDs on those parts
                ' are left alone.
                oPDLAssembly.Parts.Add(oAdditionalBarPart)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Chooses the special cope angle with its side word attached, or returns "N/A". A Clad sash on
    ''' an exterior assembly is checked before the glazing bead, so a clad exterior with an Impact
    ''' bead still gets "38 Exterior".
    ''' </summary>
    Private Function GetSpecialCopeAnglesForBarToSash(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom) As String
        Dim strCopeAngleSpecialBar As String = "N/A"
        Dim strGlazingBead As String

        Dim strSide As String

        'Material Specific HardCoded Legacy Logic Goes Here
        Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material")

        'Use to Filter by Interior/Exterior Sash Type By Material
        strSide = ""
        ' The side comes from the assembly name, and the Exterior test runs last, so a name
        ' containing both words counts as Exterior.
        If oAssembly.Name.Contains("Interior") Then strSide = "Interior"
        If oAssembly.Name.Contains("Exterior") Then strSide = "Exterior"

        If strSashMaterial = "Clad" And strSide = "Exterior" Then Return "38 Exterior"

        ' The glazing bead is read only when the clad-exterior rule did not apply. An Impact bead
        ' gives "90 Interior" on either side.
        strGlazingBead = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glazing Bead")
        If strGlazingBead = "Impact" Then Return "90 Interior"

        Return strCopeAngleSpecialBar
    End Function


#End Region


#End Region

End Class
