' Turns a glass pane's list of grille bar records into manufacturing parts for wood products, and
' attaches the finished grille assembly to the window's bill of materials. PVC bars on the
' requested side are handed to a separate PVC routine before any part is built. Otherwise each bar
' entry becomes one or more parts, each carrying profile, size, length, angle, connection,
' material and color instructions. Settings shared by the whole grille are written once onto the
' assembly, because each is guarded by an Is Nothing check. After the loop, the assembly is
' attached to the first top-level BOM entry unless the component-part answer excludes this side,
' and for performance divided lites the bar quantities are totalled and the parts grouped.
Option Explicit On

Imports System.Math
Imports WeltaRia
Imports TormeVex
Imports WeltaRia.PKLibrary.SharedLibrary.MathHelpers
Imports [Interface].ParadigmPlusInterface
Imports [Interface].ParadigmPlusInterfaces
Imports [Interface].BomInterface
Imports WeltaRia.PKLibrary.VSACommon.PKCommonArrayLists

Partial Class GrilleAppQuestionFiltering_Grids
    Inherits WeltaRia.VSAPKLibrary
    ''' <summary>
    ''' Builds one part per bar entry when only one bar size is in use, or one part per physical bar
    ''' when a second size is chosen. Parts are added to oGrilleAssembly, and that assembly is then
    ''' attached to oWindow's first multilevel BOM entry. GBArrayList is read in list order.
    ''' </summary>
    Public Sub AddGrilleBOMAssemblies_GrilleBars_WoodProducts(ByVal oWindow As WeltaRia.Window, ByVal oGlass As WeltaRia.Glass, ByVal GBArrayList As List(Of GrilleBarBom), ByVal GrilleSettings As GrilleSettings, ByVal GrilleLocation As GATypes, ByVal oGrilleAssembly As TormeVex.MultilevelBom)

        ' Every length, notch position and bar width in this method snaps to this 1/64-inch grid.
        ' Twice this value, 1/32 inch, is the tolerance used to tell vertical and horizontal bars
        ' apart.
        Const INCH As Single = 0.015625!   ' 1/64 of an inch

        Dim SlopeBiasDerived As Single
        ' Counters of bars per orientation class, one per class below. Each runs across all bar
        ' entries of this pane.
        Dim PartCounter As Integer = 0
        Dim BarType As String = ""
        Dim TK As Integer

        ' The sub-units are searched for the one whose first glass is this exact pane object; Is
        ' compares references, not values. If no sub-unit matches, oMainWindow stays Nothing.
        Dim oWL As New WeltaRia.WindowList
        oWL.AddRange(GetSubUnits(oWindow, "Glass"))
        Dim oMainWindow As WeltaRia.AWindow = Nothing
        For Each oW As AWindow In oWL
            If oW.glass IsNot Nothing Then
                If oW.glass.Count > 0 Then
                    If oW.glass(0) Is oGlass Then
                        oMainWindow = oW
                        Exit For
                    End If
                End If
            End If
        Next

        ' Species, finish and color are looked up on the matched sub-unit. The two PVC flags
        ' decide below whether the PVC routine takes over.
        Dim SpeciesFinishColorInteriorBase As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oMainWindow, "PDL", "Interior", True)
        Dim SpeciesFinishColorExteriorBase As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oMainWindow, "PDL", "Exterior", True)
        Dim InteriorPVC As Boolean = (SpeciesFinishColorInteriorBase.DW_Material = "PVC")
        Dim ExteriorPVC As Boolean = (SpeciesFinishColorExteriorBase.DW_Material = "PVC")

        ' The interior bar profile answer is read once here. It is used later both on each
        ' interior part and, for one model, on the exterior assembly.
        Dim BarProfileInt As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.Grilleapp.Questions("Bar Profile - Interior"), True, "")
        Dim GlazingBeadType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glazing Bead", True, "")
        Dim RoundHead As Boolean = CSSharedFunctions.CC_IsRadiusHead(oWindow)
        Dim GrillePattern As String = oWindow.Grillepattern.BackendName

        '*************************************************************************************************
        ' 9/18/2014, per CR 7822, as of DPB 5.10.19, Vinyl Performance Divided Lites will only be         *
        ' available on the following products: Radius Head, DirectSet, Half-Round Shapes                  *
        '*************************************************************************************************
        If (GrilleLocation = GATypes.Exterior And ExteriorPVC) Or (GrilleLocation = GATypes.Interior And InteriorPVC) Then
            ' PVC bars on the requested side go to the PVC-specific routine, which returns from
            ' here. The one exception is the named series when the unit is not a radius head: that
            ' case falls through and is built as a wood bar.
            If Not (oWindow.SeriesName = "VistaLuxe Collection" And Not RoundHead) Then
                AddGrilleBOMAssemblies_PVCPDLBarGrid_WoodProducts(oWindow, oGlass, GBArrayList, GrilleSettings, GrilleLocation, oGrilleAssembly)
                Exit Sub
            End If
        End If

        Dim BarWidth As String = ""
        ' With no bars, BarWidth stays empty. Otherwise the window's grille thickness is rounded
        ' to the nearest 1/64 inch and turned into a fraction string.
        If GBArrayList.Count > 0 Then BarWidth = GeneralMath.ConvertDecimalToFraction(oWindow.Grilleapp.BarThickness, INCH, GeneralMath.RoundDirection.Nearest)

        ' A result starting with a space has that first space removed, but only if more than one
        ' character remains.
        If BarWidth.StartsWith(" ") And BarWidth.Length > 1 Then BarWidth = BarWidth.Remove(0, 1)

        ' Both widths start equal. Rad1BarWidth keeps the window-level width for the rest of the
        ' method, even though BarWidth is recomputed per bar below.
        Dim Rad1BarWidth As String = BarWidth
        Dim Rad2BarWidth As String = BarWidth

        ' The second width is taken from the answer's display name only when the question exists,
        ' is visible and is answered with something other than "None". The comparison Rad1BarWidth
        ' = Rad2BarWidth is a plain string compare, so both strings must use the same fraction
        ' format to count as equal.
        If oWindow.Grilleapp IsNot Nothing Then
            If oWindow.Grilleapp.Questions("Second Bar Size") IsNot Nothing Then
                If oWindow.Grilleapp.Questions("Second Bar Size").Visible Then
                    If oWindow.Grilleapp.Questions("Second Bar Size").CurrentAnswer IsNot Nothing Then
                        If oWindow.Grilleapp.Questions("Second Bar Size").CurrentAnswer.DisplayName <> "None" Then
                            Rad2BarWidth = oWindow.Grilleapp.Questions("Second Bar Size").CurrentAnswer.DisplayName
                        End If
                    End If
                End If
            End If
        End If

        Dim vertNum As Integer = 0
        Dim horNum As Integer = 0
        Dim skewNum As Integer = 0
        Dim radNum As Integer = 0
        For i As Integer = 0 To GBArrayList.Count - 1
            Dim gb As GrilleBarBom = CType(GBArrayList.Item(i), GrilleBarBom)
            ' When Rad1BarWidth equals Rad2BarWidth this loop stops after its first pass, so each
            ' bar entry yields one part carrying the entry's full quantity. When the two sizes
            ' differ, every pass adds another part with a quantity of one: an entry of 3
            ' gives three parts of quantity 1 each.
            For j As Integer = 0 To gb.Quantity - 1

                ' Because of the Exit For at the bottom of this loop, a quantity of gb.Quantity
                ' goes with a single pass. One per pass goes with the split case.
                Dim BarQTY As Object = If(Rad1BarWidth = Rad2BarWidth, gb.Quantity, 1)
                Dim Thickness As Single = gb.BarThickness

                ' The per-bar width comes from the bar's own thickness, rounded to 1/64 inch. It
                ' feeds the description, the profile lookup and the "Bar Size" instruction.
                BarWidth = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(Thickness, INCH, GeneralMath.RoundDirection.Nearest))

                If gb.Quantity > 0 Then
                    ' Orientation is tested in this order: radius first, then vertical, horizontal
                    ' and skew. For example, a bar with StartX 10.0 and EndX 10.02 differs by
                    ' 0.02, which is under 0.03125, so it counts as vertical.
                    If gb.OSRadius > 0.0 Then
                        radNum += 1
                        BarType = "Radius"
                        TK = radNum
                    ElseIf gb.StartX + (INCH * 2.0) > gb.EndX And gb.StartX - (INCH * 2.0) < gb.EndX Then
                        vertNum += 1
                        BarType = "Vertical"
                        TK = vertNum
                    ElseIf gb.StartY + (INCH * 2.0) > gb.EndY And gb.StartY - (INCH * 2.0) < gb.EndY Then
                        horNum += 1
                        BarType = "Horizontal"
                        TK = horNum
                    Else
                        skewNum += 1
                        BarType = "Skew"
                        TK = skewNum
                    End If
                    ' The text used for the description, the "Part Orientation" instruction and
                    ' later checks comes from the bar's own type enum. It replaces the class
                    ' string picked just above.
                    BarType = gb.BarType.ToString()

                    ' Any exception while building this part jumps to the empty Catch. The part is
                    ' then never added to the assembly, and the loop carries on with the next
                    ' pass.
                    Try
                        ' A bar whose total length times quantity comes to zero leaves the Try
                        ' before a part is created, so nothing is added for it.
                        If (gb.Quantity * gb.Length) + ((SlopeBiasDerived * 2) * gb.Quantity) = 0 Then
                            Exit Try
                        End If

                        ' The decimal thickness is read back from the rounded fraction string, so
                        ' it sits on the 1/64-inch grid.
                        Dim ThicknessDecimal As Single = GeneralMath.ConvertFractionToDecimal(BarWidth, INCH, GeneralMath.RoundDirection.Nearest)
                        If IsNumeric(BarWidth) Then ThicknessDecimal = GeneralMath.ConvertFractionToDecimal(BarWidth, INCH, GeneralMath.RoundDirection.Nearest)

                        Dim GrilleAppBackendValue As String = CSSharedFunctions.GetGrilleAppBackEndValue(oWindow.Grilleapp)
                        Dim Profile As String = GrilleAppBackendValue

                        ' Only the local Profile text is shortened. GrilleAppBackendValue keeps
                        ' the full name for the profile lookup, the notch and bar-tape checks, and
                        ' the part-type checks below.
                        If Profile = "Performance Divided Lites" Then Profile = "PDL"

                        ' Save all the info just collected into a window with Components BOM part
                        Dim oNewPart As TormeVex.MultilevelBomPart = New TormeVex.MultilevelBomPart("PDLBarPart#", CSng(BarQTY))

                        ' The description reads as location, profile, "Bar", then the bar type,
                        ' for example "Interior PDL Bar " followed by the type name. For one
                        ' series the rounded width and an inch mark are put in front.
                        oNewPart.Description = GrilleLocation.ToString() & " " & Profile & " Bar " & BarType

                        If oWindow.SeriesName = "Vivante Windows and Doors" Then
                            oNewPart.Description = BarWidth & """ " & GrilleLocation.ToString() & " " & Profile & " Bar " & BarType
                        End If

                        ' get wood grille profile
                        Dim GrillePDLPartProfile As String = GetGrillePDLPartProfile_WoodProducts(oWindow, GrilleLocation.ToString(), BarWidth, GrilleAppBackendValue)

                        ' reset the part ID based on the wood grille profile
                        oNewPart.ID = GrillePDLPartProfile

                        ' The part ID and the "Profile" instruction both hold the wood profile
                        ' value. The part-class test below reads its first character.
                        Call AddNewPartInstruction(oNewPart, "Profile", GrillePDLPartProfile)

                        Call AddNewPartInstruction(oNewPart, "Bar Size", CStr(ThicknessDecimal))
                        Dim PartType As String = "PDL Bar"
                        ' The part type defaults to PDL Bar. Wood removable and true divided lite
                        ' profiles get their own part types.
                        If Profile = "Wood Removable" Then PartType = "Wood Grille Bar"
                        If Profile = "True Divided Lites" Then PartType = "Cutlite Bar"
                        Call AddNewPartInstruction(oNewPart, "Part Type", PartType)
                        ' This "Quantity" instruction is what the PDL bar total at the end of the
                        ' method adds up.
                        oNewPart.Instructions.Add( _
                            New TormeVex.MultilevelBomInstruction("Quantity", CStr(BarQTY), InstructionTypes.General))

                        ' we need to add a part class for wood parts.
                        If oNewPart.Instructions("Part Class") Is Nothing Then
                            ' The part class is settled in steps. A profile value starting with a
                            ' digit gives Wood Part. PVC on the bar's side overrides that with PVC
                            ' Component. Any other interior bar is Wood Part. So Aluminum
                            ' Extrusion is left only for exterior, non-PVC bars whose profile
                            ' starts with a non-digit.
                            Dim PartClass As String = "Aluminum Extrusion"

                            ' Ticket 12436
                            If IsNumeric(oNewPart.Instructions("Profile").Value.Substring(0, 1)) Then
                                PartClass = "Wood Part"
                            End If

                            If GrilleLocation.ToString() = "Exterior" And CSSharedFunctions.GetSpeciesFinishColorDescription(oMainWindow, "PDL", "Exterior", True).DW_Material = "PVC" Then
                                PartClass = "PVC Component"
                            ElseIf GrilleLocation.ToString() = "Interior" And CSSharedFunctions.GetSpeciesFinishColorDescription(oMainWindow, "PDL", "Interior", True).DW_Material = "PVC" Then
                                PartClass = "PVC Component"
                            ElseIf GrilleLocation.ToString() = "Interior" Then
                                PartClass = "Wood Part"
                            End If

                            Call AddNewPartInstruction(oNewPart, "Part Class", PartClass)
                        End If
                        ' calculate the length of the PDL bar
                        Dim tempLength As Single = gb.Length + (SlopeBiasDerived * 2)
                        ' If the length is not a number, it falls back to the window height. The
                        ' test checks the string form of the value.
                        If CStr(tempLength) = "NaN" Then
                            tempLength = oWindow.Height
                        End If
                        ' The cut length is rounded to the nearest 1/64 inch. For example, 24.3
                        ' becomes 24.296875 (24 19/64), because that grid point is 0.003125 away
                        ' while 24.3125 is 0.0125 away.
                        tempLength = GeneralMath.Round(tempLength, INCH, GeneralMath.RoundDirection.Nearest)
                        AddNewPartInstruction(oNewPart, "Cut Length", CStr(tempLength))

                        AddNewPartInstruction(oNewPart, "Part Orientation", BarType)

                        AddNewPartInstruction(oNewPart, "Bar Location", GrilleLocation.ToString())

                        Dim SashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
                        Dim DirectSetStatus As Boolean = CSSharedFunctions.CC_IsDirectSet(oWindow)

                        ' Given how And binds tighter than Or, the last group means: extruded
                        ' sash, or (DirectSet and one of the two named series). This group must
                        ' hold together with exterior location, horizontal type and half-round
                        ' legs for the rounding group to be added.
                        If BarType = "Horizontal" And GrilleLocation.ToString() = "Exterior" And CSSharedFunctions.CC_IsHalfRoundLegs(oWindow) And (SashMaterial = "Extruded" Or (oWindow.ProductTypeDisplayName = "DirectSet" Or DirectSetStatus = True) And (oWindow.SeriesName = "Ultra Series" Or oWindow.SeriesName = "VistaLuxe Collection")) Then
                            AddNewPartInstruction(oNewPart, "Wood/Extrusion Length Rounding Group", "Half Round Exterior PDL Bars")
                        End If

                        Dim miteredCornerOnLeftSide As Boolean = CSSharedFunctions.CC_IsMiteredCornerOnLeftSide(oWindow)
                        Dim miteredCornerOnRightSide As Boolean = CSSharedFunctions.CC_IsMiteredCornerOnRightSide(oWindow)

                        ' see if we need to add Loose Corner Glazing kit instruction
                        Dim addLooseGlazingKit As Boolean = False
                        ' The kit instruction is added if either mitered side has at least one
                        ' corner mull among that side's mulls. A side that is not mitered is never
                        ' checked.
                        If miteredCornerOnLeftSide Then
                            For Each iMull As Mull In oWindow.LeftMulls
                                If iMull.MullType = MullTypes.Corner Then
                                    addLooseGlazingKit = True
                                End If
                            Next
                        End If
                        If miteredCornerOnRightSide Then
                            For Each iMull As Mull In oWindow.RightMulls
                                If iMull.MullType = MullTypes.Corner Then
                                    addLooseGlazingKit = True
                                End If
                            Next
                        End If

                        If addLooseGlazingKit = True Then
                            AddNewPartInstruction(oNewPart, "Loose Corner Glazing Kit", "Yes")
                        End If

                        '' add new instructions for PDL bar outside radius
                        If gb.OSRadius > 0.0 Then

                            ' Radiused bars get outside and inside radius instructions, plus a
                            ' "Radius" instruction that repeats the outside radius.
                            oNewPart.Instructions.Add( _
                                New TormeVex.MultilevelBomInstruction("Bar Outside Radius", CStr(gb.OSRadius), InstructionTypes.OutsideRadius))
                            oNewPart.Instructions.Add( _
                                New TormeVex.MultilevelBomInstruction("Bar Inside Radius", CStr(gb.ISRadius), InstructionTypes.InsideRadius))
                            oNewPart.Instructions.Add( _
                                New TormeVex.MultilevelBomInstruction("Radius", CStr(gb.OSRadius), InstructionTypes.OutsideRadius))

                        End If

                        ' Exterior bars keep their raw cope angles and take the sash material as
                        ' the coping type. Interior bars decode their angles as shown below.
                        Dim copeAngle1 As Single = gb.StartCopeAngle
                        Dim copeAngle2 As Single = gb.EndCopeAngle
                        Dim copingType As String = ""

                        ' calculate the coping type and adjust coping angles
                        Select Case GrilleLocation.ToString()

                            Case "Exterior"
                                copingType = SashMaterial

                            Case "Interior"

                                ' calculate the coping type
                                Dim copeAngle1Coping As String = ""
                                ' On interior bars the tenths digit of the angle is a code for the
                                ' coping style. For example, 45.2 gives Triangular with the angle
                                ' reset to 32, and 90.1 gives Impact at 90. Select Case compares
                                ' the Single exactly, so an angle matching none of the cases keeps
                                ' its value and gets an empty coping name.
                                Select Case copeAngle1
                                    Case 45
                                        copeAngle1Coping = "Beveled"
                                    Case 45.1!
                                        copeAngle1Coping = "Ovolo"
                                        copeAngle1 = 45.0!
                                    Case 45.2!
                                        copeAngle1Coping = "Triangular"
                                        copeAngle1 = 32.0!
                                    Case 90
                                        copeAngle1Coping = "Square (S4S)"
                                    Case 90.1!
                                        copeAngle1Coping = "Impact"
                                        copeAngle1 = 90.0!
                                    Case 90.2!
                                        copeAngle1Coping = "Custom"
                                        copeAngle1 = 90.0!
                                End Select

                                Dim copeAngle2Coping As String = ""
                                Select Case copeAngle2
                                    Case 45
                                        copeAngle2Coping = "Beveled"
                                    Case 45.1!
                                        copeAngle2Coping = "Ovolo"
                                        copeAngle2 = 45.0!
                                    Case 45.2!
                                        copeAngle2Coping = "Triangular"
                                        copeAngle2 = 32.0!
                                    Case 90
                                        copeAngle2Coping = "Square (S4S)"
                                    Case 90.1!
                                        copeAngle2Coping = "Impact"
                                        copeAngle2 = 90.0!
                                    Case 90.2!
                                        copeAngle2Coping = "Custom"
                                        copeAngle2 = 90.0!
                                End Select

                                ' Equal codings give one name, such as "Beveled". Different
                                ' codings are joined with a slash: 45 and 90.1 give
                                ' "Beveled/Impact", while an unmatched first angle with a 45
                                ' second gives "/Beveled".
                                copingType = copeAngle1Coping

                                If copeAngle1Coping <> copeAngle2Coping Then
                                    copingType &= "/" & copeAngle2Coping
                                End If

                            Case Else ' should never get here, just in case.

                        End Select

                        ' add cope angle 1 instruction
                        AddNewPartInstruction(oNewPart, "Cope Angle 1", CStr(copeAngle1))

                        ' add cope angle 2 instruction
                        AddNewPartInstruction(oNewPart, "Cope Angle 2", CStr(copeAngle2))

                        ' add coping type instruction
                        AddNewPartInstruction(oNewPart, "Coping Type", copingType)

                        ' add cut angle 1 instruction
                        ' Cut Angle Always reported perpendicular to the length.
                        AddNewPartInstruction(oNewPart, "Cut Angle 1", CStr(SharedLibrary.MathHelpers.Round(CSSharedFunctions.BOM_FormatCutAngle(CSng(PI / 2 - gb.BarCutAngle(0))), 0.001, GeneralMath.RoundDirection.Nearest)))

                        ' add cut angle 2 instruction
                        ' Cut Angle Always reported perpendicular to the length.
                        AddNewPartInstruction(oNewPart, "Cut Angle 2", CStr(SharedLibrary.MathHelpers.Round(CSSharedFunctions.BOM_FormatCutAngle(CSng(PI / 2 - gb.BarCutAngle(1))), 0.001, GeneralMath.RoundDirection.Nearest)))

                        ' Each cut angle is reported as PI/2 minus the bar's cut angle, then
                        ' formatted and rounded to 0.001. The connection checks below compare it
                        ' to 90, so a square end has to format to 90.
                        Dim connection1 As String = "Rectangular"
                        Dim connection2 As String = "Rectangular"

                        ' Set Connection 1 and 2 instructions
                        If Not gb.BarType = GrilleBarTypes.HorizontalBar And Not gb.BarType = GrilleBarTypes.VerticalBar Then
                            ' Connections are settled in order, and later rules win. Any bar that
                            ' is neither horizontal nor vertical starts as Geometric, and so does
                            ' any end whose cut angle is not 90. A radiused bar makes both ends
                            ' Radius. An end-work description containing "radius" (lower-case,
                            ' case-sensitive) makes that end Radius.
                            connection1 = "Geometric"
                            connection2 = "Geometric"
                        End If

                        If Not CommonConstants.SinglesAreEqual(GetInstructionValues_Numeric(oNewPart.Instructions("Cut Angle 1")), 90) Then
                            connection1 = "Geometric"
                        End If

                        If Not CommonConstants.SinglesAreEqual(GetInstructionValues_Numeric(oNewPart.Instructions("Cut Angle 2")), 90) Then
                            connection2 = "Geometric"
                        End If

                        If gb.OSRadius > 0.0 Then   ' Bar is Radiused
                            connection1 = "Radius"
                            connection2 = "Radius"
                        End If

                        If gb.EndWorkType.StartW.Contains("radius") Then connection1 = "Radius"
                        If gb.EndWorkType.EndW.Contains("radius") Then connection2 = "Radius"

                        ' Rectangular-Radius is used only when all of the following hold: exterior
                        ' location, horizontal type, non-round glass, an exterior door with
                        ' extruded sash, and both ends still Rectangular after the rules above. At
                        ' least one end's work must also mention "straight".
                        If (GrilleLocation = GATypes.Exterior) Then
                            If BarType = "Horizontal" Then
                                If Not oGlass.GlassShape = WeltaRia.WindowTypes.GlassRound Then
                                    If CSSharedFunctions.CC_IsExteriorDoor(oWindow) Then
                                        If CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "") = "Extruded" Then
                                            If connection1 = "Rectangular" And connection2 = "Rectangular" Then
                                                If gb.EndWorkType.StartW.Contains("straight") Or gb.EndWorkType.EndW.Contains("straight") Then
                                                    connection1 = "Rectangular-Radius"
                                                    connection2 = "Rectangular-Radius"
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        AddNewPartInstruction(oNewPart, "Connection 1", connection1)

                        AddNewPartInstruction(oNewPart, "Connection 2", connection2)


                        Dim ChangeSpeciesAnswerValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Change Species", True, "")
                        Dim WireBrushedPanelAnswerValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Wire Brushed Panel", True, "")
                        Dim PerformanceOrNot As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
                        ' Assembly-level instructions like this one are written only when missing.
                        ' The first bar processed sets them for the whole grille.
                        If oGrilleAssembly.Instructions("Performance") Is Nothing Then
                            AddNewAssemblyInstruction(oGrilleAssembly, "Performance", PerformanceOrNot)
                        End If

                        ' add Horizontal Bar Run Through Verticals Assembly instruction at the unit level
                        If oGrilleAssembly.Instructions("Horizontal Bars Run Through Vertical") Is Nothing Then
                            ' The check receives both bar widths converted to numbers. If it finds
                            ' that vertical bars run through the horizontals, horizontals are
                            ' recorded as not running through.
                            Dim horBarsRunThroughVerticals As String = "True"
                            If CheckIfVerticalBarsRunThroughHorizontal(oWindow, oGlass, CommonConstants.Frac2Num(Rad1BarWidth), CommonConstants.Frac2Num(Rad2BarWidth)) Then
                                horBarsRunThroughVerticals = "False"
                            End If

                            AddNewAssemblyInstruction(oGrilleAssembly, "Horizontal Bars Run Through Vertical", horBarsRunThroughVerticals)

                            ' also add it to the window level, for the solution's end meters/master production list
                            If oWindow.MultiLevelBOM IsNot Nothing Then
                                ' The same value is copied onto the window's first BOM entry, but
                                ' only when that entry is named "Unit" and does not already have
                                ' it.
                                If oWindow.MultiLevelBOM.Count > 0 Then
                                    If oWindow.MultiLevelBOM(0).Name = "Unit" Then
                                        If oWindow.MultiLevelBOM(0).Instructions("Horizontal Bars Run Through Vertical") Is Nothing Then
                                            AddNewAssemblyInstruction(oWindow.MultiLevelBOM(0), "Horizontal Bars Run Through Vertical", horBarsRunThroughVerticals)
                                        End If
                                    End If
                                End If
                            End If

                        End If

                        Select Case GrilleLocation.ToString()


                            '++++++++++++++++++++++++++++ INTERIOR  ++++++++++++++++
                            Case "Interior"
                                ' The interior species comes from the matched sub-unit, while the
                                ' color below is read from oWindow. Wood removable profiles use
                                ' their own species and color lookup instead.
                                Dim Species As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oMainWindow, "PDL", "Interior", True).DW_Material

                                ' Per Ticket 24297
                                If Profile = "Wood Removable" Then
                                    Species = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Wood Removable", "Interior", True).DW_Material
                                End If

                                Call AddNewPartInstruction(oNewPart, "Species", Species)

                                ' non applicable, changed to dash (3/23/2012)
                                If oGrilleAssembly.Instructions("Interior Species") Is Nothing Then
                                    ' The opposite side's species is recorded as "-", so an
                                    ' interior grille still fills both species slots on the
                                    ' assembly.
                                    AddNewAssemblyInstruction(oGrilleAssembly, "Interior Species", Species)
                                End If

                                If oGrilleAssembly.Instructions("Exterior Species") Is Nothing Then
                                    AddNewAssemblyInstruction(oGrilleAssembly, "Exterior Species", "-")
                                End If

                                Dim Color As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "PDL", "Interior", True).ColorFinish

                                ' Per Ticket 24297
                                If Profile = "Wood Removable" Then
                                    Color = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Wood Removable", "Interior", True).ColorFinish
                                End If

                                Call AddNewPartInstruction(oNewPart, "Color", Color)

                                ' The species and color are added to the end of the description
                                ' built earlier.
                                oNewPart.Description = oNewPart.Description & " " & Species & " " & Color

                                If oGrilleAssembly.Instructions("Interior Color") Is Nothing Then
                                    AddNewAssemblyInstruction(oGrilleAssembly, "Interior Color", Color)
                                End If

                                ' if one exists it should exist on all to show whether we want Wire Brushing or not
                                If oGrilleAssembly.Instructions("Wire Brushed Panel") Is Nothing And (WireBrushedPanelAnswerValue = "Interior Side" Or WireBrushedPanelAnswerValue = "Both Sides") Then
                                    ' Wire brushing is recorded only when the answer covers this
                                    ' side, and only by the first bar that reaches this point.
                                    AddNewAssemblyInstruction(oGrilleAssembly, "Wire Brushed Panel", WireBrushedPanelAnswerValue)
                                End If

                                Call AddNewPartInstruction(oNewPart, "Bar Profile - Interior", BarProfileInt)


                            '++++++++++++++++++++++++ EXTERIOR  ++++++++++++++++++
                            Case "Exterior"

                                ' The Craftsman model check decides the interior bar profile
                                ' recorded on an exterior assembly further down.
                                Dim CraftsmanUnit As Boolean = (CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "") = "Craftsman")

                                Dim SpeciesExt As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oMainWindow, "PDL", "Exterior", True).DW_Material
                                Dim ExteriorSashFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Finish", True, "")
                                Dim ExteriorFinishType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Finish Type", True, "")
                                Dim ExteriorDLBarFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Divided Lite Bar Finish", True, "")
                                Dim ExteriorBarMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Bar Material", True, "")

                                Dim WoodExtBar As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.Grilleapp, "Wood Exterior Bar", True, "")
                                ' The exterior bar material is settled in order, with the last
                                ' matching rule winning. An unfinished sash or finish type gives
                                ' Wood, unless the bar finish is one of the two listed paint
                                ' finishes or the bar material is aluminum. The named series turns
                                ' any non-PVC value into Aluminum. Finally, an answer of "No" to
                                ' the wood exterior bar question forces Aluminum.
                                If (ExteriorSashFinish = "Unfinished" Or ExteriorFinishType = "Unfinished") And Not (ExteriorDLBarFinish = "K-Kron2" Or ExteriorDLBarFinish = "Primed Latex") And Not (ExteriorBarMaterial = "Aluminum") Then
                                    SpeciesExt = "Wood"
                                End If
                                If oWindow.SeriesName = "VistaLuxe Collection" And SpeciesExt <> "PVC" Then
                                    SpeciesExt = "Aluminum"
                                End If
                                If WoodExtBar = "No" Then
                                    SpeciesExt = "Aluminum"
                                End If

                                Call AddNewPartInstruction(oNewPart, "Bar Material", SpeciesExt)

                                ' An exterior grille still records an interior bar profile.
                                ' Craftsman units use the answered profile; otherwise the named
                                ' series uses Square (S4S), and every other series uses Beveled.
                                If oGrilleAssembly.Instructions("Bar Profile - Interior") Is Nothing Then
                                    If CraftsmanUnit Then
                                        AddNewAssemblyInstruction(oGrilleAssembly, "Bar Profile - Interior", BarProfileInt)
                                    Else

                                        ' Ticket 13430
                                        If oWindow.SeriesName = "VistaLuxe Collection" Then
                                            AddNewAssemblyInstruction(oGrilleAssembly, "Bar Profile - Interior", "Square (S4S)")
                                        Else
                                            AddNewAssemblyInstruction(oGrilleAssembly, "Bar Profile - Interior", "Beveled")
                                        End If

                                    End If
                                End If

                                ' if one exists it should exist on all to show whether we want Wire Brushing or not
                                If oGrilleAssembly.Instructions("Wire Brushed Panel") Is Nothing And (WireBrushedPanelAnswerValue = "Exterior Side" Or WireBrushedPanelAnswerValue = "Both Sides") Then
                                    AddNewAssemblyInstruction(oGrilleAssembly, "Wire Brushed Panel", WireBrushedPanelAnswerValue)
                                End If

                                If SpeciesExt = "Aluminum" Or SpeciesExt = "Metal" Then

                                    ' case 7039 -- if aluminum and unfinished then 'Primed' is the color
                                    Dim Color As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "PDL", "Exterior", True).DW_Color
                                    ' For aluminum bars, an unfinished color, or any color
                                    ' containing "Primed", is recorded on the part as "Primed".
                                    ' Metal bars keep the looked-up color.
                                    Dim Finish As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "PDL", "Exterior", True).Finish
                                    If (SpeciesExt = "Aluminum") And (Color = "Unfinished" Or Color.Contains("Primed")) Then
                                        AddNewPartInstruction(oNewPart, "Color", "Primed")
                                    Else
                                        Call AddNewPartInstruction(oNewPart, "Color", Color)
                                    End If

                                    If oGrilleAssembly.Instructions("Exterior Color") Is Nothing Then
                                        AddNewAssemblyInstruction(oGrilleAssembly, "Exterior Color", Color)

                                    End If

                                    ' Ticket 10860 - Set Color Code and Color Abbreviation Instructions
                                    Dim ColorAbbreviation As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "PDL", "Exterior", True).ColorCode
                                    ' The color-code instruction receives the ColorCode field, and
                                    ' the "Color Abbreviation" instruction receives the
                                    ' ColorAbbreviation field, even though the local variable
                                    ' names are the other way round.
                                    Dim ColorName As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "PDL", "Exterior", True).ColorAbbreviation
                                    Dim Color_QA As String = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "PDL", "Exterior", True).Color_QA
                                    Call AddNewPartInstruction(oNewPart, "Milenix Color Code", ColorAbbreviation)
                                    Call AddNewPartInstruction(oNewPart, "Color Abbreviation", ColorName)
                                    Call AddNewPartInstruction(oNewPart, "Color_QA", Color_QA)

                                    ' The finish type is written only when the lookup returns a
                                    ' non-empty finish.
                                    If Finish.Length > 0 Then
                                        Call AddNewPartInstruction(oNewPart, "Finish Type", Finish)
                                        If oGrilleAssembly.Instructions("Exterior Finish Type") Is Nothing Then
                                            AddNewAssemblyInstruction(oGrilleAssembly, "Exterior Finish Type", Finish)
                                        End If
                                    End If

                                ElseIf SpeciesExt <> "PVC" Then
                                    ' Every value reaching this branch is neither Aluminum, Metal
                                    ' nor exactly PVC. So "Pine" survives only when SpeciesExt
                                    ' contains "PVC" without being equal to it; otherwise the
                                    ' species is looked up on the matched sub-unit.
                                    Dim Species As String = "Pine"

                                    ' case 6585 -- issue with PDLs showing up as PVC on the shop order.
                                    If SpeciesExt <> "Metal" And SpeciesExt <> "Aluminum" And Not SpeciesExt.Contains("PVC") Then
                                        Species = CSSharedFunctions.GetSpeciesFinishColorDescription(oMainWindow, "PDL", "Exterior", True).DW_Material
                                    End If

                                    AddNewPartInstruction(oNewPart, "Species", Species)
                                    If oGrilleAssembly.Instructions("Exterior Species") Is Nothing Then
                                        AddNewAssemblyInstruction(oGrilleAssembly, "Exterior Species", Species)
                                    End If

                                    If oGrilleAssembly.Instructions("Interior Species") Is Nothing Then
                                        AddNewAssemblyInstruction(oGrilleAssembly, "Interior Species", "-")
                                    End If

                                    Dim Color As String = ""
                                    Dim ExteriorSashFinishBackEndAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Finish", True, "")

                                    ' The exterior color is chosen in order. A primed or
                                    ' unfinished sash finish is used as is. One specific finish
                                    ' value is combined with the exterior color answer, or with
                                    ' the sash color answer when the exterior color is empty.
                                    ' Anything else falls back to the looked-up color-finish text.
                                    If ExteriorSashFinishBackEndAnswer.Contains("Primed") Or ExteriorSashFinishBackEndAnswer = "Unfinished" Then
                                        Color = ExteriorSashFinishBackEndAnswer
                                    ElseIf ExteriorSashFinishBackEndAnswer = "K-Kron2" Then
                                        Dim ExteriorColorBackEndAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True, "")
                                        Color = ExteriorColorBackEndAnswer & " " & ExteriorSashFinishBackEndAnswer
                                        If ExteriorColorBackEndAnswer = "" Then
                                            Dim ExteriorSashColorAnswerBackEnd As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Sash Color", True, "")
                                            Color = ExteriorSashColorAnswerBackEnd & " " & ExteriorSashFinishBackEndAnswer
                                        End If
                                    End If
                                    If Color = "" Then
                                        Color = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "PDL", "Exterior", True).DW_ColorFinish
                                    End If
                                    Call AddNewPartInstruction(oNewPart, "Color", Color)

                                    If oGrilleAssembly.Instructions("Exterior Color") Is Nothing Then
                                        AddNewAssemblyInstruction(oGrilleAssembly, "Exterior Color", Color)
                                    End If

                                ElseIf SpeciesExt = "PVC" Then
                                    ' PVC exterior bars take their color and finish straight from
                                    ' the exterior species lookup.
                                    AddNewPartInstruction(oNewPart, "Color", CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "PDL", "Exterior", True).Color)

                                    AddNewPartInstruction(oNewPart, "Finish", CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "PDL", "Exterior", True).Finish)
                                    AddNewPartInstruction(oNewPart, "Bar Material", SpeciesExt)

                                    ' AddNewAssemblyInstruction keeps an existing instruction, so
                                    ' only the first exterior PVC bar processed sets these.
                                    AddNewAssemblyInstruction(oGrilleAssembly, "Exterior Color", CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "PDL", "Exterior", True).Color)
                                    AddNewAssemblyInstruction(oGrilleAssembly, "Exterior Finish", CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "PDL", "Exterior", True).Finish)
                                    AddNewAssemblyInstruction(oGrilleAssembly, "Bar Material", CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "PDL", "Exterior", True).DW_Material)

                                End If

                        End Select


                        ' add notch locations for wood removable grilles
                        If GrilleAppBackendValue = "Wood Removable" Then
                            ' Only notches with a positive width and a center point are numbered,
                            ' starting at 1. Vertical bars use the center's X, horizontal bars use
                            ' its Y, and other bar types record 0.
                            If gb.Notches.Count > 0 Then
                                Dim notchNum As Integer = 1
                                Dim strNotchDisplay As String = ""
                                For intNotchCount As Integer = 0 To gb.Notches.Count - 1
                                    Dim notchLocation As Single = 0.0!
                                    If gb.Notches(intNotchCount).NotchWidth > 0.0! And Not gb.Notches(intNotchCount).NotchCenterP Is Nothing Then
                                        If gb.BarType = GrilleBarTypes.VerticalBar Then
                                            notchLocation = gb.Notches(intNotchCount).NotchCenterP.X
                                        ElseIf gb.BarType = GrilleBarTypes.HorizontalBar Then
                                            notchLocation = gb.Notches(intNotchCount).NotchCenterP.Y
                                        End If
                                        ' Each notch position is snapped to 1/64 inch. The decimal
                                        ' value is stored as a numbered instruction, and its
                                        ' fraction form with an inch mark is added to the running
                                        ' display string.
                                        notchLocation = GeneralMath.Round(notchLocation, INCH, GeneralMath.RoundDirection.Nearest)

                                        ' add notch location for each notch
                                        Call AddNewPartInstruction(oNewPart, "Notch Location " & CStr(notchNum), CStr(notchLocation))

                                        Dim strNotchLocation As String = GeneralMath.ConvertDecimalToFraction(notchLocation, INCH, GeneralMath.RoundDirection.Nearest) & """"
                                        strNotchDisplay &= strNotchLocation & " | "
                                        notchNum += 1
                                    End If
                                Next

                                ' The display string joins the entries with " | ", and the final
                                ' separator is trimmed: "a | b | " becomes "a | b".
                                If strNotchDisplay.Length > 0 Then

                                    ' trim the separator at the end
                                    If strNotchDisplay.EndsWith(" | ") Then strNotchDisplay = strNotchDisplay.Remove(strNotchDisplay.Length - 3, 3)

                                    ' add notch location display
                                    Call AddNewPartInstruction(oNewPart, "Notch Locations", strNotchDisplay)
                                End If
                            End If

                            ' don't add for radius head since fitting is redined.
                            If Not CSSharedFunctions.CC_IsRadiusHead(oWindow) Then
                                ' The loose-grille flag is set once per assembly, and never on
                                ' radius-head units.
                                If oGrilleAssembly.Instructions("Loose Wood Grille") Is Nothing Then
                                    AddNewAssemblyInstruction(oGrilleAssembly, "Loose Wood Grille", "Yes")
                                End If
                            End If

                        End If

                        ' add Bar Tape Color instruction
                        If oGrilleAssembly.Instructions("Bar Tape Color") Is Nothing And GrilleAppBackendValue = "Performance Divided Lites" Then
                            ' The bar tape color comes from a named custom-string lookup, and only
                            ' for performance divided lites. It is set once per assembly.
                            Dim barTapeColor As String = CSSharedFunctions.CustomString("ReturnPDLBarTapeColor", Nothing, oWindow)
                            AddNewAssemblyInstruction(oGrilleAssembly, "Bar Tape Color", barTapeColor)
                        End If

                        ' add populate instruction for bar labeling
                        AddBarLabelInstruction(oWindow, oGlass, oNewPart, GBArrayList, gb)

                        ' Add the created part to the BOM
                        oGrilleAssembly.Parts.Add(oNewPart)

                    Catch ex As Exception
                    End Try
                End If

                ' Ticket 12216 - exit loop if there is only one bar size.
                If Rad1BarWidth = Rad2BarWidth Then Exit For

            Next
        Next

        ' Ticket #7859
        Dim IsGrilleAssemblyAdded As Boolean = True

        ' The component-part answer can restrict the order to one side. When that side is not
        ' GrilleLocation, the assembly has its parts filled but is not attached to the window.
        Dim componentPartAnswerValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part", True, "")

        If GrilleLocation = GATypes.Interior Then
            If componentPartAnswerValue = "Exterior Bars" Then
                IsGrilleAssemblyAdded = False
            End If
        End If

        If GrilleLocation = GATypes.Exterior Then
            If componentPartAnswerValue = "Interior Bars" Then
                IsGrilleAssemblyAdded = False
            End If
        End If

        ' The assembly is attached as a child of the window's first top-level BOM entry, after all
        ' its parts are built. A window with no BOM entries gets nothing.
        If IsGrilleAssemblyAdded Then
            If oWindow.MultiLevelBOM IsNot Nothing Then
                If oWindow.MultiLevelBOM.Count > 0 Then
                    If oGrilleAssembly IsNot Nothing Then
                        oWindow.MultiLevelBOM(0).Add(oGrilleAssembly)
                    End If
                End If
            End If
        End If

        ' calculate the total PDL bar count
        If oWindow.Grilleapp.DisplayName = "Performance Divided Lites" Then
            ' The quantities are summed from each part's "Quantity" instruction, so splitting bars
            ' does not change the total. For example, entries of 3 and 2 give 5 whether they make
            ' two parts or five. Non-numeric quantities are skipped.
            Dim totalPDLBarCount As Single = 0.0!
            For Each mPart As MultilevelBomPart In oGrilleAssembly.Parts
                If mPart.Instructions("Quantity") IsNot Nothing Then
                    If IsNumeric(mPart.Instructions("Quantity").Value) Then
                        totalPDLBarCount += CDbl(mPart.Instructions("Quantity").Value)
                    End If
                End If
            Next

            ' add PDL bar count instruction
            AddNewAssemblyInstruction(oGrilleAssembly, "PDL Bar Count", CStr(totalPDLBarCount))

            ' add interior or exterior PDL Bar count instruction
            If oGrilleAssembly.Name.Contains("Interior") Then
                ' The side-specific count depends on the assembly's name containing "Interior" or
                ' "Exterior". A name with neither gets only the overall count. Grouping runs after
                ' the count, so the count reflects the parts as they were built.
                AddNewAssemblyInstruction(oGrilleAssembly, "PDL Bar Count Interior", CStr(totalPDLBarCount))
            ElseIf oGrilleAssembly.Name.Contains("Exterior") Then
                AddNewAssemblyInstruction(oGrilleAssembly, "PDL Bar Count Exterior", CStr(totalPDLBarCount))
            End If

            ' group the PDL bar parts if needed
            GroupPDLBarPartsByProfileOrientationLength(oGrilleAssembly)
        End If

    End Sub
End Class
