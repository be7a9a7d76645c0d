' Builds bill-of-materials parts for a window's vinyl grille bars: each entry in the bar list
' becomes one or more MultilevelBomPart objects, which are filled with part data, cut and cope
' details, connection types and colour text, and then added to the grille BOM passed in. Part data
' comes from GetGrillePartInformation_VinylProducts, keyed by grille location and the bar's size
' fraction. Some values are written once to the grille BOM, or to the window's top "Unit" BOM, by
' whichever bar reaches them first. After every bar is processed, the parts are grouped, and the
' grille BOM is attached under the window's first BOM entry.
Imports Microsoft.VisualBasic.CallType
Imports WeltaRia.PKLibrary.PKUpdate
Imports WeltaRia.VSAPKLibrary
Imports System.Math
Imports WeltaRia.PKLibrary.GrilleApp
Imports ZALDETIA.Services
Imports TormeVex
#Region "Programmable Knowledge Routines"
Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits VSAPKLibrary
#Region "Instruction Routines"
#Region "Common"
    ''' <summary>
    ''' Adds one part per grille bar, or one per copy when a distinct second bar size is answered,
    ''' then groups the parts and attaches GrilleBOM to ow.MultiLevelBOM(0); the caller supplies the
    ''' bar list, settings and the empty or partly filled GrilleBOM.
    ''' </summary>
    Sub AddGrilleBOMAssemblies_VinylProducts(ByVal ow As Window, ByVal oGlass As Glass, ByVal GBArrayList As List(Of GrilleBarBom), ByVal GrilleSettings As GrilleSettings, ByVal GrilleLocation As GATypes, ByVal GrilleBOM As MultilevelBom)
        Dim CurrentDescription As String = ""
        Dim CurrentValue As Integer
        ' These counters run across every bar in this call, so each orientation class is numbered
        ' on its own, e.g. the third vertical bar gets CurrentValue 3 even if radius bars came
        ' between.
        Dim NumHorizontal As Integer = 0
        Dim NumVertical As Integer = 0
        Dim NumRadius As Integer = 0
        Dim NumSkew As Integer = 0
        Dim PartFraction As String = ""
        ' The grille pattern's back-end name is read once here and only used for the Ladder coping
        ' rule in the Forgent branch.
        Dim BackEndValue As String = ow.Grillepattern.BackendName
        Dim barCount As Integer
        Dim barCount2 As Integer
        Dim grillebar As GrilleBarBom
        If CBool(GBArrayList.Count > 0) Then
            ' Window-level bar thickness is rounded to the nearest 1/64 inch (0.015625) and given
            ' an inch mark; this value only seeds the two bar-size strings below, because
            ' PartFraction is replaced per bar inside the loop.
            PartFraction = GeneralMath.ConvertDecimalToFraction(ow.Grilleapp.BarThickness, 0.015625, GeneralMath.RoundDirection.NearestOrPlusInfinity) & Chr(34)
        End If
        ' A single leading space in the fraction text is dropped, but only when something remains
        ' after it.
        If PartFraction.StartsWith(" ") And PartFraction.Length > 1 Then
            PartFraction = PartFraction.Remove(0, 1)
        End If
        Dim BarSizeFractionFirst As String
        Dim BarSizeFractionSecond As String
        BarSizeFractionFirst = PartFraction
        BarSizeFractionSecond = PartFraction
        ' A second bar size counts only when the question exists, is visible, is answered and the
        ' answer is not "None"; its display text is then compared as a string with the first size
        ' to pick the quantity mode.
        If Not ow.Grilleapp Is Nothing AndAlso Not ow.Grilleapp.Questions("Second Bar Size") Is Nothing AndAlso ow.Grilleapp.Questions("Second Bar Size").Visible AndAlso Not ow.Grilleapp.Questions("Second Bar Size").CurrentAnswer Is Nothing AndAlso Not (ow.Grilleapp.Questions("Second Bar Size").CurrentAnswer.DisplayName = "None") Then
            BarSizeFractionSecond = ow.Grilleapp.Questions("Second Bar Size").CurrentAnswer.DisplayName
        End If

        ' Each list entry is one bar definition; its Quantity says how many identical copies it
        ' stands for.
        For barCount = 0 To GBArrayList.Count - 1
            grillebar = CType(GBArrayList.Item(barCount), GrilleBarBom)
            ' When Quantity is zero or less this inner loop does not run, so that entry adds
            ' nothing to the BOM.
            For barCount2 = 0 To grillebar.Quantity - 1
                Dim CutLength As Single
                ' In single-size mode one part carries the full copy count; in two-size mode each
                ' copy gets its own part with quantity 1.
                Dim Quantity As Object = CType(If(BarSizeFractionFirst = BarSizeFractionSecond, grillebar.Quantity, 1), Object)
                Dim BarThickness As Single
                CutLength = CType((GBArrayList.Item(barCount).EndX - GBArrayList.Item(barCount).StartX), Single)
                BarThickness = grillebar.BarThickness
                ' The part size is taken from this bar's own thickness, rounded to 1/64 inch, so
                ' bars of different thickness look up different part numbers.
                PartFraction = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(BarThickness, 0.015625, GeneralMath.RoundDirection.NearestOrPlusInfinity)) & Chr(34)
                Dim BarSizeFraction As String = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(BarThickness, 0.015625, GeneralMath.RoundDirection.NearestOrPlusInfinity))
                If grillebar.Quantity > 0 Then
                    ' Radius is tested first, so a curved bar whose ends share an X value still
                    ' counts as radius rather than vertical.
                    If grillebar.OSRadius > 0 Then
                        NumRadius += 1
                        CurrentDescription = "Radius"
                        CurrentValue = NumRadius
                    ElseIf grillebar.StartX + 0.03125 > grillebar.EndX And grillebar.StartX - 0.03125 < grillebar.EndX Then
                        NumVertical += 1
                        CurrentDescription = "Vertical"
                        CurrentValue = NumVertical
                    ElseIf grillebar.StartY + 0.03125 > grillebar.EndY And grillebar.StartY - 0.03125 < grillebar.EndY Then
                        NumHorizontal += 1
                        CurrentDescription = "Horizontal"
                        CurrentValue = NumHorizontal
                    Else
                        NumSkew += 1
                        CurrentDescription = "Skew"
                        CurrentValue = NumSkew
                    End If

                    ' The geometric label is replaced by the bar type's name, so only the counter
                    ' value survives from the classification; every later test of "Vertical" or
                    ' "Radius" compares against this type name.
                    CurrentDescription = grillebar.BarType.ToString
                End If


                Dim numPerSection As Integer = 0
                If CurrentDescription = "Vertical" Then
                    If CBool(Not oGlass.Questions("Number Wide") Is Nothing) And CBool(Not oGlass.Questions("Number High") Is Nothing) Then
                        If oGlass.Questions("Number Wide").Visible And oGlass.Questions("Number High").Visible Then
                            numPerSection = GeneralMath.Round(CurrentValue / oGlass.Questions("Number Wide").CurrentFloatValue, 1, GeneralMath.RoundDirection.PlusInfinity)
                        End If
                    End If
                End If

                ' Any exception inside this block drops the current bar and the loop goes on;
                ' Parts.Add is the last statement, so a failed bar leaves no part behind, though
                ' BOM-level instructions written earlier stay.
                Try
                    Dim FractionalDeductOff As Single
                    Dim Damnyousnipezzer As String
                    FractionalDeductOff = GrilleSettings.Stem_Thickness_X_Intersection
                    Dim curcount As Integer = 0

                    ' The part number lookup uses the grille location name and this bar's size
                    ' fraction.
                    Damnyousnipezzer = GetGrillePartInformation_VinylProducts(ow, "Part Number", GrilleLocation.ToString, PartFraction)

                    ' Quantity is held as Object and converted to Single for the part's initial
                    ' value, which may be recomputed below.
                    Dim GrilleBarAssembly As New MultilevelBomPart(Damnyousnipezzer, CType(Quantity, Single))
                    GrilleBarAssembly.Description = CurrentDescription & " " & GetGrillePartInformation_VinylProducts(ow, "Part Description", GrilleLocation.ToString, PartFraction)

                    Dim bardiameter As Single

                    Dim GrilleBarOrientation As String = CurrentDescription

                    ' The same orientation text is stored under two instruction names.
                    AddNewPartInstruction(GrilleBarAssembly, "Part Orientation", GrilleBarOrientation)
                    AddNewPartInstruction(GrilleBarAssembly, "Orientation", GrilleBarOrientation)
                    Dim _PartClass As String
                    _PartClass = ""
                    ' Part Class and Part Type are looked up with an empty size string, so they do
                    ' not vary with bar thickness.
                    GrilleBarAssembly.Instructions.Add(New MultilevelBomInstruction("Part Class", GetGrillePartInformation_VinylProducts(ow, "Part Class", GrilleLocation.ToString, _PartClass), InstructionTypes.None))
                    Dim _PartType As String
                    _PartType = ""
                    GrilleBarAssembly.Instructions.Add(New MultilevelBomInstruction("Part Type", GetGrillePartInformation_VinylProducts(ow, "Part Type", GrilleLocation.ToString, _PartType), InstructionTypes.None))

                    Dim height As Single = grillebar.Length + bardiameter * 2
                    ' The cut length is rounded to the nearest 1/64 inch, e.g. 24.3 × 64 = 1555.2
                    ' → 1555/64 = 24.296875, and stored as text.
                    Dim BarLength As String = GeneralMath.Round(height, 0.015625, GeneralMath.RoundDirection.NearestOrPlusInfinity)
                    GrilleBarAssembly.Instructions.Add(New MultilevelBomInstruction("Quantity", CType(Quantity, String), InstructionTypes.None))

                    AddNewPartInstruction(GrilleBarAssembly, "Bar Size", CType(BarThickness, String))

                    GrilleBarAssembly.Instructions.Add(New MultilevelBomInstruction("Cut Length", BarLength, InstructionTypes.CutLength))
                    ' The fractional form uses the same 1/64 rounding as the decimal cut length,
                    ' so the two instructions agree.
                    Dim CutLengthFractional As String = GeneralMath.ConvertDecimalToFraction(height, 0.015625, GeneralMath.RoundDirection.NearestOrPlusInfinity) & Chr(34)
                    GrilleBarAssembly.Instructions.Add(New MultilevelBomInstruction("Cut Length (Fractional Inches)", CutLengthFractional))


                    GrilleBarAssembly.Instructions.Add(New MultilevelBomInstruction("Part Length", GetGrillePartInformation_VinylProducts(ow, "Part Length", GrilleLocation.ToString, PartFraction), InstructionTypes.None))

                    ' A fractional part length is added only when the looked-up value parses as a
                    ' number.
                    If IsNumeric(GrilleBarAssembly.Instructions("Part Length").Value) Then
                        Dim PartLengthFractional As String = GeneralMath.ConvertDecimalToFraction(CSng(GrilleBarAssembly.Instructions("Part Length").Value), 0.015625, GeneralMath.RoundDirection.NearestOrPlusInfinity) & Chr(34)
                        GrilleBarAssembly.Instructions.Add(New MultilevelBomInstruction("Part Length (Fractional Inches)", PartLengthFractional))
                    End If

                    Dim CopingType As String = ""
                    Dim StartCopeAngle As Single
                    Dim EndCopeAngle As Single
                    StartCopeAngle = grillebar.StartCopeAngle
                    EndCopeAngle = grillebar.EndCopeAngle
                    ' For this series, coping ends are labelled from the cope angles alone; only
                    ' 61, 22 and the 61.1 marker are known, and any other angle leaves that side
                    ' blank, e.g. 45 and 61 give " to Unit".
                    If ow.SeriesName = "Forgent Series" Then
                        'Coping types are shown in a way that reads logically for the product.
                        Dim StartAngle As String = ""
                        Dim EndAngle As String = ""
                        Select Case StartCopeAngle
                            Case 61
                                StartAngle = "Unit"
                            Case 22
                                StartAngle = "Unit"
                            ' 61.1 marks a bar-to-bar end: it is labelled "Bar" and reported as a
                            ' plain 61 in the cope angle instructions.
                            Case 61.1F
                                StartAngle = "Bar"
                                StartCopeAngle = 61
                        End Select
                        Select Case EndCopeAngle
                            Case 61
                                EndAngle = "Unit"
                            Case 22
                                EndAngle = "Unit"
                            Case 61.1F
                                EndAngle = "Bar"
                                EndCopeAngle = 61
                        End Select

                        'If Ladder Grille.
                        If BackEndValue = "Ladder" And GrilleBarOrientation = "Vertical" Then
                            CopingType = "Ladder"
                        Else
                            CopingType = StartAngle & " to " & EndAngle
                        End If

                    Else
                        ' Outside that series, coping comes from position: the daylight opening's
                        ' edges are computed from its start plus width and height.
                        Dim DOLocX, DOLocY, DOEndLocX, DOEndLocY As Single
                        DOLocX = oGlass.DOStartX
                        DOLocY = oGlass.DOStartY
                        DOEndLocX = oGlass.DOStartX + oGlass.DOWidth
                        DOEndLocY = oGlass.DOStartY + oGlass.DOHeight
                        'Determine Copingtype
                        Select Case GrilleBarOrientation

                            Case "Horizontal"
                                ' A bar starting within 0.25 inch of the opening edge butts the
                                ' unit, otherwise another bar, e.g. DOStartX 2.0 with StartX 2.2
                                ' gives "Unit", with StartX 5.0 "Bar".
                                If CBool(grillebar.StartX <= DOLocX + 0.25) Then
                                    CopingType &= "Unit" & " to "
                                Else
                                    CopingType &= "Bar" & " to "
                                End If


                                ' The result reads like "Unit to Bar"; a unit end adds a trailing
                                ' space, a bar end does not. Orientations other than Horizontal
                                ' and Vertical leave CopingType empty.
                                If CBool(grillebar.EndX >= DOEndLocX - 0.25) Then
                                    CopingType &= "Unit" & " "
                                Else
                                    CopingType &= "Bar"
                                End If

                            Case "Vertical"
                                If CBool(grillebar.StartY <= DOLocY + 0.25) Then
                                    CopingType &= "Unit" & " to "
                                Else
                                    CopingType &= "Bar" & " to "
                                End If


                                If CBool(grillebar.EndY >= DOEndLocY - 0.25) Then
                                    CopingType &= "Unit" & " "
                                Else
                                    CopingType &= "Bar"
                                End If

                        End Select

                    End If

                    AddNewPartInstruction(GrilleBarAssembly, "Coping Type", CopingType)

                    AddNewPartInstruction(GrilleBarAssembly, "Cope Angle 1", CType(StartCopeAngle, String))

                    AddNewPartInstruction(GrilleBarAssembly, "Cope Angle 2", CType(EndCopeAngle, String))

                    ' Profile, Color and Hinging are all looked up with the per-bar size fraction.
                    GrilleBarAssembly.Instructions.Add(New MultilevelBomInstruction("Profile", GetGrillePartInformation_VinylProducts(ow, "Profile", GrilleLocation.ToString, PartFraction), InstructionTypes.None))


                    GrilleBarAssembly.Instructions.Add(New MultilevelBomInstruction("Color", GetGrillePartInformation_VinylProducts(ow, "Color/Finish", GrilleLocation.ToString, PartFraction), InstructionTypes.None))

                    GrilleBarAssembly.Instructions.Add(New MultilevelBomInstruction("Hinging", GetGrillePartInformation_VinylProducts(ow, "Hinging", GrilleLocation.ToString, PartFraction), InstructionTypes.None))


                    ' Wood parts additionally get a fixed species instruction.
                    If GrilleBarAssembly.Instructions("Part Class").Value = "Wood Part" Then
                        GrilleBarAssembly.Instructions.Add(New MultilevelBomInstruction("Species", "Pine"))
                    End If

                    ' Each cut angle is π/2 minus the bar's end angle, passed through
                    ' BOM_FormatCutAngle and rounded to 0.001; the results are tested against 90
                    ' below to choose connection types.
                    AddNewPartInstruction(GrilleBarAssembly, "Cut Angle 1", CType(SharedLibrary.MathHelpers.Round(CSSharedFunctions.BOM_FormatCutAngle(CType((System.Math.PI / 2 - (CType(grillebar.BarCutAngle(0), Single))), Single)), 0.001, GeneralMath.RoundDirection.NearestOrPlusInfinity), String))

                    AddNewPartInstruction(GrilleBarAssembly, "Cut Angle 2", CType(SharedLibrary.MathHelpers.Round(CSSharedFunctions.BOM_FormatCutAngle(CType((System.Math.PI / 2 - (CType(grillebar.BarCutAngle(1), Single))), Single)), 0.001, GeneralMath.RoundDirection.NearestOrPlusInfinity), String))
                    Dim Connection1 As String = "Rectangular"
                    Dim Connection2 As String = "Rectangular"
                    ' Connection rules apply in order and later ones win: any bar type other than
                    ' Horizontal or Vertical is Geometric, any end whose cut angle is not 90 is
                    ' Geometric, radius bars are Radius at both ends, and an end work text
                    ' containing lowercase "radius" sets that end to Radius.
                    If Not (grillebar.BarType = GrilleBarTypes.Horizontal Or grillebar.BarType = GrilleBarTypes.Vertical) Then
                        Connection1 = "Geometric"
                        Connection2 = "Geometric"
                    End If
                    If Not CommonConstants.SinglesAreEqual(GetInstructionValues_Numeric(GrilleBarAssembly.Instructions("Cut Angle 1")), 90) Then Connection1 = "Geometric"

                    If Not CommonConstants.SinglesAreEqual(GetInstructionValues_Numeric(GrilleBarAssembly.Instructions("Cut Angle 2")), 90) Then Connection2 = "Geometric"


                    If grillebar.OSRadius > 0 Then
                        Connection1 = "Radius"
                        Connection2 = "Radius"
                    End If

                    If grillebar.EndWorkType.StartW.Contains("radius") Then
                        Connection1 = "Radius"
                    End If

                    If grillebar.EndWorkType.EndW.Contains("radius") Then
                        Connection2 = "Radius"
                    End If

                    AddNewPartInstruction(GrilleBarAssembly, "Connection 1", Connection1)
                    AddNewPartInstruction(GrilleBarAssembly, "Connection 2", Connection2)

                    'Grille colors need to be added to the BOM
                    'Dont add colors based on if Bar is in the widthline. Instead check if color assignment="OS Band"
                    Dim TestOSBandColor As Boolean = (GrilleLocation = GATypes.Exterior) And CSSharedFunctions.CC_IsVinyl(ow)
                    If (TestOSBandColor _
                        And CSSharedFunctions.GetQuestionCurrentBackEndValue(ow, "Species-Finish-Color", "Exterior Coating", True, "") = "Yes") Then
                        Dim OSBandColor As String = GetGrillePartInformation_VinylProducts(ow, "Exterior Coating Color", GrilleLocation.ToString, PartFraction)
                        If OSBandColor <> "" And OSBandColor <> "None" Then
                            GrilleBarAssembly.Instructions.Add(New MultilevelBomInstruction("Exterior Coating Color", OSBandColor, InstructionTypes.None))
                        End If

                        'assumes that all colors are the same
                        If GrilleBOM.Instructions("Exterior Coating Color") Is Nothing Then
                            GrilleBOM.Instructions.Add(New MultilevelBomInstruction("Exterior Coating Color", OSBandColor, InstructionTypes.None))
                        End If

                    End If

                    ' Colour text is built from the window's finish answers, e.g. exterior
                    ' "White", feature "Custom", custom "Blue", interior "Oak" gives "White with
                    ' Custom Blue Exterior and Oak Interior ".
                    Dim ColorInfo As String = ""

                    Dim WoodExtColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(ow, "Species-Finish-Color", "Exterior Color", True, "")
                    Dim CustExtColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(ow, "Species-Finish-Color", "Custom Exterior Color", True, "")
                    Dim ExtFinColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(ow, "Species-Finish-Color", "Exterior Feature Color", True, "")

                    Dim WoodIntColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(ow, "Species-Finish-Color", "Interior Color", True, "")
                    Dim CustInteriorColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(ow, "Species-Finish-Color", "Custom Interior Color", True, "")
                    Dim WoodIntLam As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(ow, "Species-Finish-Color", "Interior Finish", True, "")
                    'may not have a ext color if unit is primed
                    If WoodExtColor IsNot Nothing Then ColorInfo = WoodExtColor
                    If Not ExtFinColor Is Nothing And ExtFinColor <> "" Then
                        If ExtFinColor = "Custom" Then
                            ColorInfo &= " with " & ExtFinColor & " " & CustExtColor & " Exterior "
                        Else
                            ColorInfo &= " with " & ExtFinColor & " Exterior "
                        End If
                    End If
                    ' VB treats Nothing as equal to "", so a missing or empty exterior colour
                    ' replaces everything built so far with interior-only text.
                    If WoodExtColor = "" Then
                        ColorInfo = WoodIntColor & " Interior "
                    Else
                        If Not WoodIntColor Is Nothing And WoodIntColor <> "" Then
                            If WoodIntColor = "Custom" Then
                                ColorInfo &= "and " & WoodIntColor & " " & CustInteriorColor & " Interior "
                            Else
                                ColorInfo &= "and " & WoodIntColor & " Interior "
                            End If
                        End If
                        ' The laminate note is appended only in the branch where an exterior
                        ' colour exists.
                        If WoodIntLam = "No Interior Laminate" Then
                            ColorInfo &= "/" & WoodIntLam
                        End If
                    End If

                    AddNewPartInstruction(GrilleBarAssembly, "Color Information", ColorInfo)

                    'Handle the top level color instruction as the same as the part color if the top level color is blank
                    If Not GrilleBarAssembly.Instructions("Color") Is Nothing _
                        And GrilleBOM.Instructions("Color") Is Nothing Then
                        ' The first bar's Color is copied up to the grille BOM when it has none
                        ' yet.
                        GrilleBOM.Instructions.Add(New MultilevelBomInstruction("Color", GrilleBarAssembly.Instructions("Color").Value))
                    End If

                    'for reinforcement bars calculate quanitities based on number of bars required 
                    If Not (GrilleBarAssembly.Instructions("Cut Length") Is Nothing) _
                        And Not (GrilleBarAssembly.Instructions("Part Length") Is Nothing) _
                        And Not (GrilleBarAssembly.Instructions("Quantity") Is Nothing) _
                        Then

                        If GrilleBarAssembly.ID = "5887" Or GrilleBarAssembly.ID = "5890" Then
                            ' Value becomes cut length over stock length times quantity, e.g. 24 /
                            ' 96 × 4 = 1.0; parts with these two IDs are multiplied by 1.2, giving
                            ' 1.2. A non-numeric Part Length makes CSng throw, which drops the bar
                            ' through the Catch.
                            GrilleBarAssembly.Value = (CSng(GrilleBarAssembly.Instructions("Cut Length").Value) / CSng(GrilleBarAssembly.Instructions("Part Length").Value)) * CSng(GrilleBarAssembly.Instructions("Quantity").Value) * 1.2
                        Else
                            GrilleBarAssembly.Value = (CSng(GrilleBarAssembly.Instructions("Cut Length").Value) / CSng(GrilleBarAssembly.Instructions("Part Length").Value)) * CSng(GrilleBarAssembly.Instructions("Quantity").Value)
                        End If

                    End If

                    ' A zero Part Length yields an infinite Single, which is ≥ 9999, so the value
                    ' falls back to the plain quantity, as it does for negative results.
                    If GrilleBarAssembly.Value >= 9999 Or GrilleBarAssembly.Value < 0 Then GrilleBarAssembly.Value = CSng(GrilleBarAssembly.Instructions("Quantity").Value)

                    'If there are different ways bars can run through,
                    'account for this and set the instruction at the unit level
                    If GrilleBOM.Instructions("Horizontal Bars Run Through Vertical") Is Nothing Then

                        Dim RunThroughValue As String = "True"
                        ' Both bar-size fractions are converted to numbers; a True result from the
                        ' check stores "False" for horizontal bars running through vertical ones.
                        If CheckIfVerticalBarsRunThroughHorizontal(ow, oGlass, CDbl(CommonConstants.Frac2Num(BarSizeFractionFirst)), CDbl(CommonConstants.Frac2Num(BarSizeFractionSecond))) Then RunThroughValue = "False"

                        ' This runs only while the grille BOM lacks the instruction, so the first
                        ' bar to get here fixes it for the whole grille.
                        AddNewAssemblyInstruction(GrilleBOM, "Horizontal Bars Run Through Vertical", RunThroughValue)

                        'check if the unit level BOM has this instruction and if not add it
                        If Not ow.MultiLevelBOM Is Nothing AndAlso ow.MultiLevelBOM.Count > 0 AndAlso ow.MultiLevelBOM(0).Name = "Unit" Then
                            If ow.MultiLevelBOM(0).Instructions("Horizontal Bars Run Through Vertical") Is Nothing Then
                                AddNewAssemblyInstruction(ow.MultiLevelBOM(0), "Horizontal Bars Run Through Vertical", RunThroughValue)
                            End If
                        End If
                    End If

                    'Radius instructions are needed when ordering a round vinyl grille
                    If grillebar.OSRadius > 0 Then
                        ' Radius bars carry outside and inside radii, with the outside radius
                        ' repeated under "Radius", each tagged with a conversion instruction type.
                        GrilleBarAssembly.Instructions.Add(New MultilevelBomInstruction("Bar Outside Radius", CType(grillebar.OSRadius, String), InstructionTypes.ConvertBarLengthToRadius))
                        GrilleBarAssembly.Instructions.Add(New MultilevelBomInstruction("Bar Inside Radius", CType(grillebar.ISRadius, String), InstructionTypes.ConvertRadiusIDToLength))
                        GrilleBarAssembly.Instructions.Add(New MultilevelBomInstruction("Radius", CType(grillebar.OSRadius, String), InstructionTypes.ConvertBarLengthToRadius))
                    End If
                    If GrilleLocation = GATypes.Exterior And CurrentDescription = "Radius" Then
                        ' Exterior grilles whose bar type name is "Radius" get a grille length 12
                        ' inches longer than the bar.
                        GrilleBarAssembly.Instructions.Add(New MultilevelBomInstruction("Grille Length", CStr(grillebar.Length + 12)))

                    End If

                    Dim cnt As Integer
                    cnt = 0
                    Dim NumberString As String
                    NumberString = ""

                    If NumberString.EndsWith(", ") Then
                        NumberString = NumberString.Remove(NumberString.Length - 2, 2)
                    End If

                    ' Labels are set from the whole bar list and the current bar, so the label
                    ' routine can relate this bar to the others.
                    AddBarLabelInstruction(ow, oGlass, GrilleBarAssembly, GBArrayList, grillebar)

                    GrilleBOM.Parts.Add(GrilleBarAssembly)

                Catch

                End Try

                ' With no distinct second bar size, each list entry yields one part whose quantity
                ' covers all its copies. With a second size, one part is added for every copy, and
                ' each carries a quantity of one.
                If BarSizeFractionFirst = BarSizeFractionSecond Then Exit For
            Next

        Next

        ' Grouping runs once after all bars are in GrilleBOM; the grille BOM is then attached and
        ' tagged with the unit location only when the window already has at least one BOM entry,
        ' otherwise it stays unattached.
        GroupPDLBarPartsByProfileOrientationLength(GrilleBOM)


        'add the grille parts to the unit parts.
        'GrilleBOM is an arbitrary name for Window parts from grilles
        If Not ow.MultiLevelBOM Is Nothing AndAlso ow.MultiLevelBOM.Count > 0 AndAlso Not GrilleBOM Is Nothing Then

            'add grille parts to the unit parts
            ow.MultiLevelBOM(0).Add(GrilleBOM)

            'add the current window's index
            AddNewAssemblyInstruction(GrilleBOM, "Unit Location ID", ow.VisualIndicator)

        End If

    End Sub

#End Region
#End Region
    
End Class
#End Region
