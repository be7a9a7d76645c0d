' Computes manufacturing values for bill-of-materials parts by reading and writing their named
' instructions. The run-time method divides each part's rounded cut length, converted to feet, by
' its feet-per-minute rate and totals the minutes on the assembly. The vinyl geometric/radius
' method fixes casing cut angles and lengthens uncased trim pieces. The wood rounding method walks
' an assembly tree and stores "Cut Length (Rounded)" with group-specific allowances, then writes a
' readable sum of the two lengths. The run-time method only reads "Cut Length (Rounded)", so parts
' not yet given that instruction get no run time.
Option Strict Off
Imports WeltaRia.Common.CommonWindowInvariants
Imports TormeVex
Imports WeltaRia.Common
Imports ZALDETIA.BaseParadigmPlus.wwwGaldavex.Common
Imports ZALDETIA.BaseParadigmPlus.wwwGaldavex.PKLibrary
Imports ZALDETIA.BaseParadigmPlus.wwwGaldavex.PKLibrary.BillOfMaterials
Imports ZALDETIA.BaseParadigmPlus.wwwGaldavex.PKLibrary.PKEnumerations
Imports ZALDETIA.BaseParadigmPlus.wwwGaldavex

Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials
    ''' <summary>
    ''' Only the direct Parts of oAssembly are timed; sub-assemblies are not visited. Example: a
    ''' rounded cut length of 30 in becomes 2.5 ft; at 5 feet per minute that gives 0.5 minutes,
    ''' which is written on the part and added to the total.
    ''' </summary>
    Public Sub AddRunTimeInstructionToWoodPartsAndAssemblies(ByVal oAssembly As MultilevelBom)
        Dim TotalRunTime As Single = 0
        Dim RunTime As Single
        Dim StepsPerMinute As Single
        Dim CutLengthFeet As Single

        For Each oComponent As MultilevelBomPart In oAssembly.Parts
            ' RunTime, in minutes, will equal length / feet per minute
            If oComponent.Instructions("Run Time (Feet per Minute)") IsNot Nothing And oComponent.Instructions("Cut Length (Rounded)") IsNot Nothing Then
                If IsNumeric(oComponent.Instructions("Run Time (Feet per Minute)").Value) And IsNumeric(oComponent.Instructions("Cut Length (Rounded)").Value) Then
                    ' A rate of zero or less skips the part, which avoids dividing by zero. Such
                    ' parts get no run-time instruction and add nothing to the total.
                    If CType(oComponent.Instructions("Run Time (Feet per Minute)").Value, Single) > 0 Then
                        StepsPerMinute = CType(oComponent.Instructions("Run Time (Feet per Minute)").Value, Single)
                        ' Cut Length (Rounded) is in inches, so dividing by 12 gives feet. That
                        ' length is rounded to a tenth of a foot before it is divided by the rate.
                        CutLengthFeet = CType(oComponent.Instructions("Cut Length (Rounded)").Value, Single) / 12
                        CutLengthFeet = GeneralMath.Round(CType(CutLengthFeet, Single), 0.1, GeneralMath.RoundDirection.Closest)

                        ' UnitValue is fixed at 1, so multiplying by it leaves the run time
                        ' unchanged.
                        Dim UnitValue As Single = 1
                        RunTime = (CutLengthFeet / StepsPerMinute) * UnitValue

                        ' round to the nearest tenth.
                        RunTime = GeneralMath.Round(CType(RunTime, Single), 0.1, GeneralMath.RoundDirection.Closest)

                        AddNewPartInstruction(oComponent, "Run Time (Minutes)", RunTime)
                        ' The total is a sum of per-part values that were already rounded to
                        ' tenths, not a rounding of the raw sum.
                        TotalRunTime += RunTime
                    End If
                End If
            End If
        Next

        ' The total is written even when no part qualified, in which case it is 0.
        AddNewAssembyInstruction(oAssembly, "Total Run Time (Minutes)", TotalRunTime)
    End Sub
    ''' <summary>
    ''' All question answers come from the wrapping of the first window, so Common.Windows must not
    ''' be empty. Every lookup reads the "Casing-Jambs-Trim" step.
    ''' </summary>
    Private Sub AddToRadiusGeometricCutLength_Vinyl(ByVal Common As VSACommon)
        Dim oWrapping As VSAWrapping = Common.Windows(0).ParentWrapping
        Dim sQuestionStep As String = "Casing-Jambs-Trim"
        Dim sPocketFrameConfig As String = "Jambs Applied"
        Dim CasingJambTrimStep As String = "Casing-Jambs-Trim"
        ' Despite its name, this holds the "Jambs Applied" answer. The interior and extension-jamb
        ' length rule uses it.
        Dim sNotCasedAllFour As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, sQuestionStep, sPocketFrameConfig)

        Dim sCasedUnitQuestion As String = "Apply Exterior Casing/Accessories"
        Dim sCasedUnitValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, CasingJambTrimStep, sCasedUnitQuestion)

        Dim sCasedUnitQuestioninterior As String = "Apply Interior Casing/Accessories"
        Dim sCasedUnitValueInterior As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, CasingJambTrimStep, sCasedUnitQuestioninterior)

        Dim ExteriorCasingAccessories As String = "Exterior Casing/Accessories"
        Dim sCasedUnitQuestionAccessories As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, CasingJambTrimStep, ExteriorCasingAccessories)

        Dim SillNosingQuestion As String = "Sill Nosing"
        Dim sSillNosing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, CasingJambTrimStep, SillNosingQuestion)

        Dim CasingAllFour As String = "Casing All 4 Sides"

        Dim sCasingAllFour As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, CasingJambTrimStep, CasingAllFour)

        Dim bGeometric As Boolean = False
        Dim bHead As Boolean = False
        For Each oWindow As AWindow In Common.Windows
            If CSSharedFunctions.CC_IsGeometric(oWindow) Then bGeometric = True
            If CSSharedFunctions.CC_IsRadiusHead(oWindow) Then bHead = True
        Next

        ' After this exit at least one flag is set, so the later (bHead Or bGeometric) tests
        ' always pass. Series with no geometric or radius-head window are left untouched.
        If Not bGeometric And Not bHead Then Exit Sub

        Dim OA As Integer
        Dim OrderAccessoriesname As String
        ' Walks each top-level BOM group by index and uses the group's name to choose rules. Only
        ' each group's own Parts are visited, not nested groups.
        For OA = 0 To Common.MultiLevelBOM.Count - 1
            OrderAccessoriesname = Common.MultiLevelBOM(OA).Name
            For Each oPart As MultilevelBomPart In Common.MultiLevelBOM(OA).Parts
                If oPart.Instructions("Cut Length") IsNot Nothing Then
                    ' Angle rewrites apply only to the "Exterior Casing/Accessories" group, and
                    ' only when that answer mentions Casing or Brickmould.
                    If (bHead Or bGeometric) And OrderAccessoriesname = ExteriorCasingAccessories And (sCasedUnitQuestionAccessories.Contains("Casing") Or sCasedUnitQuestionAccessories.Contains("Brickmould")) Then
                        If oPart.Instructions("Cut Angle 1") IsNot Nothing And oPart.Instructions("Cut Angle 2") IsNot Nothing Then
                            If IsNumeric(oPart.Instructions("Cut Angle 1").Value) AndAlso IsNumeric(oPart.Instructions("Cut Angle 2").Value) Then
                                ' The order of these ElseIf tests matters. "Sill Nosing" is tested
                                ' before "Sill" because a nosing description also contains "Sill",
                                ' so a nosing part only ever takes this first branch.
                                If oPart.Description.Contains("Sill Nosing") Then
                                    ' Option Strict Off lets the instruction value be compared
                                    ' with "45" as a string. Any end that is not mitered at 45 is
                                    ' set square, at 90.
                                    If oPart.Instructions("Cut Angle 1").Value <> "45" Then
                                        oPart.Instructions("Cut Angle 1").Value = 90
                                    End If
                                    If oPart.Instructions("Cut Angle 2").Value <> "45" Then
                                        oPart.Instructions("Cut Angle 2").Value = 90
                                    End If
                                ElseIf oPart.Description.Contains("Sill") And sCasingAllFour = "Yes" Then
                                    oPart.Instructions("Cut Angle 1").Value = 45
                                    oPart.Instructions("Cut Angle 2").Value = 45
                                ElseIf oPart.Description.Contains("LeftSide") And sSillNosing = "Standard Sill Nosing" Then
                                    If Common.Windows(0).SeriesName = "Latitude Series" Then
                                        If oPart.Instructions("Cut Angle 1").Value = "45" Then
                                            oPart.Instructions("Cut Angle 1").Value = CStr(15)
                                        End If
                                    ElseIf Common.Windows(0).SeriesName = "Windquest Series" Then
                                        If oPart.Instructions("Cut Angle 1").Value = "45" Then
                                            oPart.Instructions("Cut Angle 1").Value = CStr(13)
                                        End If
                                    End If
                                ElseIf oPart.Description.Contains("LeftSide") And sCasingAllFour = "Yes" Then
                                    oPart.Instructions("Cut Angle 1").Value = 45
                                ElseIf oPart.Description.Contains("RightSide") And sSillNosing = "Standard Sill Nosing" Then
                                    If Common.Windows(0).SeriesName = "Latitude Series" Then
                                        If oPart.Instructions("Cut Angle 2").Value = "45" Then
                                            oPart.Instructions("Cut Angle 2").Value = CStr(15)
                                        End If
                                    ElseIf Common.Windows(0).SeriesName = "Windquest Series" Then
                                        If oPart.Instructions("Cut Angle 2").Value = "45" Then
                                            oPart.Instructions("Cut Angle 2").Value = CStr(13)
                                        End If
                                    End If
                                ElseIf oPart.Description.Contains("RightSide") And sCasingAllFour = "Yes" Then
                                    oPart.Instructions("Cut Angle 2").Value = 45
                                End If
                            End If
                        End If
                    End If
                    ' This runs for every part in every group that has a numeric cut length, not
                    ' just exterior casing. Example: 30.03 rounds to the nearest 1/16, giving
                    ' 30.0.
                    If IsNumeric(oPart.Instructions("Cut Length").Value) Then
                        Dim geoLength As Single = GeneralMath.Round(CSng(oPart.Instructions("Cut Length").Value), 0.0625, GeneralMath.RoundDirection.Closest)
                        oPart.Instructions("Cut Length").Value = geoLength
                        If oPart.Instructions("Cut Length (Fractional Inches)") IsNot Nothing Then
                            ' geoLength is already a multiple of 1/16, so converting down to the
                            ' nearest 1/64 reproduces it exactly.
                            Dim sCutLengthFractionalInches As String = GeneralMath.ConvertDecimalToFraction(geoLength, 0.015625, GeneralMath.RoundDirection.Down) + """"
                            oPart.Instructions("Cut Length (Fractional Inches)").Value = sCutLengthFractionalInches
                        End If
                    End If
                End If
                If bGeometric Or bHead Then
                    Dim LengthAdd As Single = 0
                    Dim GrpName As String
                    GrpName = OrderAccessoriesname
                    ' Any group whose name contains "Extension Jamb" is folded into the "Extension
                    ' Jambs" case, so it shares the interior rule.
                    If OrderAccessoriesname.Contains("Extension Jamb") Then
                        GrpName = "Extension Jambs"
                    End If

                    Select Case GrpName
                        Case "Exterior Casing/Accessories"
                            ' When exterior casing is not applied ("No" or "Component
                            ' Back-Order"), trim pieces get 7 in extra. Sill pieces never do.
                            If (sCasedUnitValue = "No" Or sCasedUnitValue = "Component Back-Order") And Not oPart.Description.Contains("Sill") Then
                                LengthAdd = 7
                            End If
                        ' Both tests assign 7 rather than adding it, so meeting both conditions
                        ' still gives 7, not 14.
                        Case "Interior Casing/Accessories", "Extension Jambs"
                            If sCasedUnitValueInterior = "No" Then
                                LengthAdd = 7
                            End If
                            If sNotCasedAllFour = "No" Or sNotCasedAllFour = "Component Back-Order" Then
                                LengthAdd = 7
                            End If
                    End Select
                    ' This runs after the 1/16 rounding, so a 7 in allowance keeps the length on a
                    ' sixteenth. Both ends are then forced square, which overrides any angle set
                    ' above.
                    If LengthAdd > 0 Then
                        ChangeGeoPartCutLength(oPart, LengthAdd)

                        If Not oPart.Instructions("Cut Angle 1") Is Nothing Then
                            oPart.Instructions("Cut Angle 1").Value = "90"
                        End If

                        If Not oPart.Instructions("Cut Angle 2") Is Nothing Then
                            oPart.Instructions("Cut Angle 2").Value = "90"
                        End If

                    End If
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Parts that already carry "Cut Length (Rounded)" are skipped, so running this again does not
    ''' stack allowances. On vinyl, only Forgent and Teutonic series are rounded. Other vinyl parts,
    ''' and wood-side parts outside the listed classes, have their raw cut length stored as the
    ''' rounded value.
    ''' </summary>
    Private Sub AddCutLengthRounded_Wood(ByVal oAssembly As MultilevelBom, ByVal oCommon As AVSACommon)
        'This sub only takes wood parts, extrusions, and bar PVCs.
        'It takes the cut length, and adds to it the necessary amount
        'to make sure the cut relative to the start does not need carpentry's attention.
        'This result is stored in "Cut Length (Rounded)" for each part.

        Dim bIsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(oCommon.Windows(0))

        For Each oPart As MultilevelBomPart In oAssembly.Parts
            If oPart.Instructions("Cut Length (Rounded)") Is Nothing Then
                If oPart.Instructions("Cut Length") IsNot Nothing Then
                    Dim Roundedvalue As Single = GetInstructionValues_Numeric(oPart.Instructions("Cut Length"))

                    If Not bIsVinyl Then
                        Dim PartClass As String = GetInstructionValues(oPart.Instructions("Part Class"))
                        Dim PartType As String = GetInstructionValues(oPart.Instructions("Part Type"))
                        ' And binds tighter than Or here. So only "PVC Component" needs the "PDL
                        ' Bar" type, the Jambliner, Jambliner Closure and Weather Seal types
                        ' qualify in any class, and any part with a rounding-group instruction
                        ' qualifies too.
                        If PartClass = "Wood Part" _
                        Or PartClass = "Aluminum Extrusion" _
                        Or PartClass = "PVC Component" And PartType = "PDL Bar" _
                        Or PartType = "Jambliner" _
                        Or PartType = "Jambliner Closure" _
                        Or PartType = "Weather Seal" _
                        Or Not oPart.Instructions("Wood/Extrusion Length Rounding Group") Is Nothing Then
                            Dim Cutangle1 As Single = GetInstructionValues_Numeric(oPart.Instructions("Cut Angle 1"))
                            Dim Cutangle2 As Single = GetInstructionValues_Numeric(oPart.Instructions("Cut Angle 2"))
                            Dim Bevel1 As Single = GetInstructionValues_Numeric(oPart.Instructions("Bevel 1"))
                            Dim Bevel2 As Single = GetInstructionValues_Numeric(oPart.Instructions("Bevel 2"))
                            Dim Connection1 As String = GetInstructionValues(oPart.Instructions("Connection 1"))
                            Dim Connection2 As String = GetInstructionValues(oPart.Instructions("Connection 2"))
                            Dim Radius As String = GetInstructionValues(oPart.Instructions("Radius"))
                            ' A radius aluminum extrusion loses its rounding-group instruction and
                            ' instead gets the bending scrap for its profile added to its length.
                            If PartClass = "Aluminum Extrusion" And Radius <> "" Then
                                If oPart.Instructions("Wood/Extrusion Length Rounding Group") IsNot Nothing Then oPart.Instructions.Remove(oPart.Instructions("Wood/Extrusion Length Rounding Group"))
                                Roundedvalue += SpliceRadiusAluminumExtrusions_GetRadiusBendingScrap(GetInstructionValues(oPart.Instructions("Profile")))
                            Else
                                'Else for Aluminum Extrusions (Non-Radius)
                                If PartType = "Cutlite Bar" _
                                Or PartType = "PDL Bar" _
                                Or PartType = "Wood Grille Bar" Then
                                    ' For grille-type bars, an end counts as angled when it has a
                                    ' Radius or Geometric connection, or a cut angle that is
                                    ' neither 0 nor 90. Example: 30.2 in with end 1 at 30 degrees
                                    ' rounds away from zero to 31, plus 2 gives 33; if end 2 is
                                    ' also angled, 33 stays 33 and becomes 35.
                                    Dim CutLengthroundingadd As Boolean = False
                                    If Connection1 = "Radius" Or Connection1 = "Geometric" Or Not Cutangle1 = 0 And Not CommonConstants.SinglesAreEqual(Cutangle1, 90) Then
                                        Roundedvalue = Round(Roundedvalue, 1, RoundingDirections.Away_From_Zero) + 2
                                        CutLengthroundingadd = True
                                    End If
                                    If Connection2 = "Radius" Or Connection2 = "Geometric" Or Not Cutangle2 = 0 And Not CommonConstants.SinglesAreEqual(Cutangle2, 90) Then
                                        Roundedvalue = Round(Roundedvalue, 1, RoundingDirections.Away_From_Zero) + 2
                                        CutLengthroundingadd = True
                                    End If
                                    ' AndAlso binds before Or, so the half-round exterior PDL
                                    ' group always gets this quarter step, even after whole-inch
                                    ' adds. Example: 30.1 rounds up to 30.25, plus 0.25 gives
                                    ' 30.5.
                                    If Not CutLengthroundingadd AndAlso (Connection1 = "Rectangular-Radius" Or Connection2 = "Rectangular-Radius") Or GetInstructionValues(oPart.Instructions("Wood/Extrusion Length Rounding Group")) = "Half Round Exterior PDL Bars" Then
                                        Roundedvalue = Round(Roundedvalue, 0.25, RoundingDirections.Away_From_Zero) + 0.25
                                    End If
                                Else
                                    Dim RoundingGroup As String = GetInstructionValues(oPart.Instructions("Wood/Extrusion Length Rounding Group"))
                                    Dim RoundingGroupAdd As Single = 0
                                    ' A rounding group that parses as a non-negative number is
                                    ' added directly in inches. Negative or non-numeric groups
                                    ' fall through to the named cases below.
                                    If Single.TryParse(RoundingGroup, RoundingGroupAdd) AndAlso RoundingGroupAdd >= 0 Then
                                        Roundedvalue += RoundingGroupAdd
                                    Else
                                        Select Case RoundingGroup
                                            Case "Bow/Bay Head/Sill Casing/Xjmb"
                                                Roundedvalue += 2
                                            Case "CNC Corner"
                                                ' CNC corners add 5 in for each beveled end without
                                                ' rounding first. Example: bevels on both ends turn
                                                ' 40 into 50.
                                                If Not Bevel1 = 0 Then
                                                    Roundedvalue += 5
                                                End If
                                                If Not Bevel2 = 0 Then
                                                    Roundedvalue += 5
                                                End If
                                            Case "Door - Mitered Stiles/Rails Extrusion"
                                                Roundedvalue += 3
                                            Case "Wood Back Band"
                                                'CLRB Item 47
                                                Dim BackBandRoundingAdd As Boolean = False
                                                'DANGEROUS ASSUMPTION (but, practical for now): all wood back bands on a timberline window or door are factory mitered at 45, except at sill where a carpenter 
                                                '(most likely in the home) will cut them 90.

                                                'assumption on rule: square is 0 degrees, miter means 45 degrees, and then 90 degree miters get treated like square connections.  Splice = connection.  
                                                'Back band tips can be angle cut regardless of its current cut angle

                                                If (Not Cutangle1 = 0 And Not Cutangle1 = 45 And Not Cutangle1 = 90) Or Connection1 = "Radius" Or Connection1 = "Geometric" Then
                                                    BackBandRoundingAdd = True
                                                    ' Round 1 to an integer value
                                                    Roundedvalue = Round(Roundedvalue, 1, RoundingDirections.Away_From_Zero) + 6
                                                End If
                                                If Not Cutangle2 = 0 And Not Cutangle2 = 45 And Not Cutangle2 = 90 Or Connection2 = "Radius" Or Connection2 = "Geometric" Then
                                                    BackBandRoundingAdd = True
                                                    Roundedvalue = Round(Roundedvalue, 1, RoundingDirections.Away_From_Zero) + 6

                                                End If
                                                ' An unangled back band still rounds up to a whole
                                                ' inch plus 2. Example: 40.3 gives 43. With one
                                                ' odd-angle end it gives 41 + 6 = 47, and with both
                                                ' ends 53.
                                                If Not BackBandRoundingAdd Then
                                                    Roundedvalue = Round(Roundedvalue, 1, RoundingDirections.Away_From_Zero) + 2

                                                End If
                                            Case "Radius Door - Stile Extrusion"
                                                Roundedvalue += 6
                                            Case "Anodized Cut To Length"
                                                Roundedvalue += 6
                                            Case "Radius Door - Straight Rail Extrusion"
                                                Roundedvalue += 0.25
                                            ' These two groups always round up to a whole inch and
                                            ' add 6, whatever the angles.
                                            Case "Geometric Extruded/Clad Frame", "Geometric Extruded/Clad Sash"
                                                Roundedvalue = Round(Roundedvalue, 1, RoundingDirections.Away_From_Zero) + 6
                                            ' A 45 end adds 3 and any other non-square end adds 6.
                                            ' With both ends at 0 or 90, the length is left
                                            ' unrounded.
                                            Case "Geometric Ultra Frame", "Geometric Ultra Sash"
                                                If Cutangle1 = 45 Then
                                                    Roundedvalue = Round(Roundedvalue, 1, RoundingDirections.Away_From_Zero) + 3
                                                ElseIf Not Cutangle1 = 0 And Not Cutangle1 = 90 Then
                                                    Roundedvalue = Round(Roundedvalue, 1, RoundingDirections.Away_From_Zero) + 6
                                                End If
                                                If Cutangle2 = 45 Then
                                                    Roundedvalue = Round(Roundedvalue, 1, RoundingDirections.Away_From_Zero) + 3
                                                ElseIf Not Cutangle2 = 0 And Not Cutangle2 = 90 Then
                                                    Roundedvalue = Round(Roundedvalue, 1, RoundingDirections.Away_From_Zero) + 6
                                                End If
                                            Case "Bevels As Angles"
                                                ' Same as the default rule below, except that any
                                                ' nonzero bevel also triggers the 6 in allowance.
                                                If (Not Cutangle1 = 0 And Not Cutangle1 = 45 And Not Cutangle1 = 90) Or Not Bevel1 = 0 Or Connection1 = "Radius" Or Connection1 = "Geometric" Then
                                                    Roundedvalue = Round(Roundedvalue, 1, RoundingDirections.Away_From_Zero) + 6
                                                End If
                                                If (Not Cutangle2 = 0 And Not Cutangle2 = 45 And Not Cutangle2 = 90) Or Not Bevel2 = 0 Or Connection2 = "Radius" Or Connection2 = "Geometric" Then
                                                    Roundedvalue = Round(Roundedvalue, 1, RoundingDirections.Away_From_Zero) + 6
                                                End If
                                            Case "Mull Cover for Radius Unit", "Mull Cover for Corner Unit"
                                                Roundedvalue = Round(Roundedvalue, 1, RoundingDirections.Away_From_Zero) + 3
                                            Case "Spread Mull Cover for Radius Unit"
                                                Roundedvalue = Round(Roundedvalue, 1, RoundingDirections.Away_From_Zero) + 6
                                            Case Else
                                                ' The default rule treats 0, 45 and 90 as needing no
                                                ' extra. Each end with another angle, or a Radius or
                                                ' Geometric connection, rounds to a whole inch and
                                                ' adds 6.
                                                If (Not Cutangle1 = 0 And Not Cutangle1 = 45 And Not Cutangle1 = 90) Or Connection1 = "Radius" Or Connection1 = "Geometric" Then
                                                    Roundedvalue = Round(Roundedvalue, 1, RoundingDirections.Away_From_Zero) + 6
                                                End If
                                                If (Not Cutangle2 = 0 And Not Cutangle2 = 45 And Not Cutangle2 = 90) Or Connection2 = "Radius" Or Connection2 = "Geometric" Then
                                                    Roundedvalue = Round(Roundedvalue, 1, RoundingDirections.Away_From_Zero) + 6
                                                End If
                                        End Select
                                    End If
                                End If
                            End If
                        End If
                    ElseIf oCommon.Windows(0).SeriesName = "Forgent Series" Or oCommon.Windows(0).SeriesName = "Teutonic Series" Then

                        ' Example: 30.02 goes to the nearest 1/64, giving 30.015625, then away
                        ' from zero to 1/32, giving 30.03125.
                        Roundedvalue = Round(Roundedvalue, 1 / 64, RoundingDirections.Closest)

                        ' Bring the number further in line with the dim's regardless of angle, bevel, connection
                        Roundedvalue = Round(Roundedvalue, 1 / 32, RoundingDirections.Away_From_Zero)
                    End If

                    ' Zero or negative results write nothing, so the part stays eligible on a
                    ' later run.
                    If Roundedvalue > 0 Then
                        ' When rounding left the length unchanged, the original instruction value
                        ' is stored instead of the Single, which keeps its exact form.
                        If IsNumeric(oPart.Instructions("Cut Length").Value) AndAlso (CommonConstants.SinglesAreEqual(oPart.Instructions("Cut Length").Value, Roundedvalue)) = True Then
                            AddNewPartInstruction(oPart, "Cut Length (Rounded)", oPart.Instructions("Cut Length").Value)
                        Else
                            AddNewPartInstruction(oPart, "Cut Length (Rounded)", Roundedvalue)
                        End If
                        AddCutLengthRounded_Wood_ConvertRoundedToMath(oPart)
                    End If
                End If
            End If
        Next
        ' Each MultilevelBom enumerates its child assemblies, so the recursion covers every level
        ' below the top.
        For Each oSubAssembly As MultilevelBom In oAssembly
            AddCutLengthRounded_Wood(oSubAssembly, oCommon)
        Next
    End Sub
    ''' <summary>
    ''' This only updates an existing "Cut Length (Rounded) (Fractional Inches)" instruction; it
    ''' never creates one. Example: a cut of 24 3/4 rounded to 26 is shown as (24 3/4 + 1 1/4) = 26,
    ''' in the form the fraction helpers produce.
    ''' </summary>
    Private Sub AddCutLengthRounded_Wood_ConvertRoundedToMath(ByVal oPart As MultilevelBomPart)
        'This sub takes the fractional inches cut length (like 24 and 3/4) and adds (62/64).
        'Since we add in cut adjustment for bevels and milling, cut length (rounded) may evaluate 
        'equaling the part length.  In this sub, we put into math what that means.
        Dim InstructionValue As String = ""

        Dim CutLengthFractional As String = GetInstructionValues(oPart.Instructions("Cut Length (Fractional Inches)"))
        Dim CutLengthRoundedFractional As String = GetInstructionValues(oPart.Instructions("Cut Length (Rounded) (Fractional Inches)"))

        If CutLengthRoundedFractional <> "" And CutLengthRoundedFractional <> CutLengthFractional Then
            If CutLengthFractional = "" Then
                InstructionValue = CutLengthRoundedFractional
            Else
                Dim AdditionDifferenceRaw As Double = CommonConstants.Frac2Num(CutLengthRoundedFractional) - CommonConstants.Frac2Num(CutLengthFractional)
                ' The difference is truncated down to a 1/64 step before it is formatted, so the
                ' displayed addition never overstates the gap.
                Dim AdditionDifference As Single = CType(SharedLibrary.MathHelpers.Round(AdditionDifferenceRaw, (1 / 64), GeneralMath.RoundDirection.Down), Single)
                ' Differences of 1/64 or less count as equal, and only the rounded length is
                ' shown.
                If Math.Abs(AdditionDifference) > 1 / 64 Then
                    InstructionValue = "(" & CutLengthFractional & " + " & CommonConstants.Num2Frac(AdditionDifference) & """) = " & CutLengthRoundedFractional
                Else
                    InstructionValue = CutLengthRoundedFractional
                End If
            End If
        Else
            ' With no rounded fraction, or one equal to the cut fraction, the plain cut fraction
            ' is shown. If both are empty, the value becomes "".
            If CutLengthFractional <> "" Then
                InstructionValue = CutLengthFractional
            End If
        End If

        If oPart.Instructions("Cut Length (Rounded) (Fractional Inches)") IsNot Nothing Then oPart.Instructions("Cut Length (Rounded) (Fractional Inches)").Value = InstructionValue

    End Sub
    ''' <summary>
    ''' Missing or non-numeric cut lengths are left alone. The fraction is written only when the
    ''' part already has a fractional instruction.
    ''' </summary>
    Private Sub ChangeGeoPartCutLength(ByVal oPart As MultilevelBomPart, ByVal sLengthAddon As Single)

        If oPart.Instructions("Cut Length") Is Nothing Then Exit Sub
        ' This Sub changes the part's cut length and cut length fractional so that it has been lengthened by whatever addon is passed to the sub.
        If Not IsNumeric(oPart.Instructions("Cut Length").Value) Then
            Exit Sub
        End If

        ' Change the part's cut length
        Dim sTempNewCutLength As Single = CDbl(oPart.Instructions("Cut Length").Value) + sLengthAddon
        oPart.Instructions("Cut Length").Value = sTempNewCutLength

        ' Now that the part's cut length has changed, we need to change the cut length fractional
        ' So if the part's cut length was 82 3/16, adding 1/4 will make its new cut length = 82 7/16
        ' Get the new cut length fractional...
        If oPart.Instructions("Cut Length (Fractional Inches)") Is Nothing Then Exit Sub

        ' Call this function to convert the new part length to fractional, but round up so it yeilds 82 7/16 not 82 3/16
        Dim sNewCutLengthFractional As String = GeneralMath.ConvertDecimalToFraction(sTempNewCutLength, 0.015625, GeneralMath.RoundDirection.Up) & """"

        ' Change the part's cutlengthfractional
        oPart.Instructions("Cut Length (Fractional Inches)").Value = sNewCutLengthFractional

    End Sub
    ''' <summary>
    ''' Returns, as text, the share of stock length a part uses, which is cut length / part length ×
    ''' quantity. Example: a 24 in cut from 96 in stock with quantity 2 gives 0.5. Missing or
    ''' non-numeric inputs, radius parts and parts marked "Allocate Percentage" = "No" all return
    ''' "1".
    ''' </summary>
    Private Function CalculatePartValue(ByVal oPart As MultilevelBomPart) As String
        If oPart.Instructions("Part Length") Is Nothing _
        Or oPart.Instructions("Cut Length") Is Nothing _
        Or oPart.Instructions("Quantity") Is Nothing Then Return "1"

        ' Or evaluates every operand, which is safe here only because the earlier check already
        ' confirmed all three instructions exist.
        If Not IsNumeric(oPart.Instructions("Part Length").Value) _
        Or Not IsNumeric(oPart.Instructions("Cut Length").Value) _
        Or Not IsNumeric(oPart.Instructions("Quantity").Value) Then Return "1"

        If oPart.Instructions("Radius") IsNot Nothing Then Return "1"

        If GetInstructionValues(oPart.Instructions("Allocate Percentage")) = "No" Then
            Return "1"
        End If

        Dim CutLengthFine, PartLengthFine, QuantityFine As Single
        Dim sCalculationString As String

        Dim sValueCalculation As String = "1"
        Dim dPartValue As Single = 1

        QuantityFine = CSng(oPart.Instructions("Quantity").Value)
        CutLengthFine = CSng(oPart.Instructions("Cut Length").Value)
        PartLengthFine = CSng(oPart.Instructions("Part Length").Value)

        ' These two part IDs ignore quantity and apply a fixed 1.2 factor. Example: a 48 in cut
        ' from 96 in stock gives 0.6. The formula text is also saved as "Part Value Calculation".
        If oPart.ID = "B5333" Or oPart.ID = "B5334" Then
            ' In crowbar board, cut length and part length we be different to get factored glue
            Dim WasteFactor As Single = 0.0
            Dim sCutLength As String = GetInstructionValues(oPart.Instructions("Cut Length"))

            WasteFactor = 1.2

            dPartValue = (CDbl(sCutLength) / PartLengthFine) * WasteFactor
            sValueCalculation = CStr(dPartValue)

            sCalculationString = ""    ' empty string.
            sCalculationString = "(" & sCutLength & " / " & CStr(PartLengthFine) & ") *" & CStr(WasteFactor)

            AddNewPartInstruction(oPart, "Part Value Calculation", sCalculationString)
        Else
            dPartValue = CutLengthFine / PartLengthFine * QuantityFine
            sValueCalculation = CStr(dPartValue)
        End If

        Return sValueCalculation


    End Function
End Class
