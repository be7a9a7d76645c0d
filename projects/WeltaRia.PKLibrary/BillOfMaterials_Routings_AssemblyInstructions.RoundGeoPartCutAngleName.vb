' Builds manufacturing instructions for a window's bill of materials. Each method reads the
' window's series, product type, dimensions, sub-unit positions or question answers, and picks a
' measurement or label from them. It then adds MultilevelBomInstruction entries to an assembly or,
' for the rebar saw setup, to a part. The shown methods read no class fields and do not call one
' another. Most decimal inch values are paired with a fractional-inch text form rounded on a 1/64
' step, with an inch mark appended. A separate helper rounds an angle to the nearest half unit by
' working on its text form.
Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
       Inherits WeltaRia.VSAPKLibrary

#Region "Methods"


#Region "Instruction/ Methods & Subs"

#Region "Helper Methods"

       ''' <summary>
       ''' Rounds an angle to the nearest half unit by working on its text rather than with
       ''' arithmetic. The part after the '.' is read as a fraction, mapped to 0, 0.5 or 1, and
       ''' added to the whole part. A value whose text has no '.', such as 45, takes the final
       ''' return and yields 0, not 45.
       ''' </summary>
       Private Function RoundGeoPartCutAngleName(ByVal sAngle As Single) As Single
           Dim sStringANgle As String = "" '123.4
           Dim asAngles() As String
           Dim f As Single
           Dim lIntAngle, lDecAngle As String
           Dim sGeoPartAngle As Single '123.5

           '-assume the angle is a single and round it to the nearest .0 or .5. 
           If IsNumeric(sAngle) Then
               ' CType from Single to String uses the current culture, so the split below depends
               ' on '.' being the decimal separator; text written with another separator takes the
               ' zero return.
               sStringANgle = CType(sAngle, String)
           End If
           If sStringANgle.Contains(".") = False Then
           Else
               ' A limit of 2 keeps everything after the first '.' in the second element, e.g.
               ' "123.4" gives "123" and "4".
               asAngles = Split(sStringANgle, ".", 2)
               With asAngles
                   lIntAngle = .GetValue(0)
                   lDecAngle = .GetValue(1)
               End With
               
               sGeoPartAngle = 0
               '-use the decimal portion as a fraction of a whole number
               f = CType(lDecAngle, Single) / CType(10 ^ lDecAngle.Length, Single)
               ' Up to 0.25 rounds down, above 0.25 through 0.75 goes to .5, and above 0.75 rounds
               ' up. So 123.4 gives 123.5, 123.25 gives 123 and 123.8 gives 124.
               If (f > 0 And f <= 0.25) Then
                   sGeoPartAngle = 0
               ElseIf (f > 0.25 And f <= 0.75) Then
                   sGeoPartAngle = 0.5
               ElseIf (f > 0.75) Then
                   sGeoPartAngle = 1.0
               End If

               Return CType(lIntAngle, Single) + sGeoPartAngle
           End If
           Return f 'returns 0 if the number is not a number or if it does not contain a decimal artifact in the string.
       End Function


#End Region

#Region "Instructions"


#End Region


#Region "Part & Instruction"


       ''' <summary>
       ''' Adds the operator location as a decimal instruction and a fractional-inch instruction,
       ''' choosing the distance from series, product type, width, shape and the Vintage and Egress
       ''' Hardware answers. Series or product types not listed leave the distance at 0 and add
       ''' nothing.
       ''' </summary>
       Private Sub AddOperatorLocationInstruction(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom)
           Dim sHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
           Dim sVintage As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage")
           Dim sEgressHardware As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Egress Hardware")
           ' GoTo jumps to the label at the end, so a Hinging answer of "S" adds no instruction at
           ' all, including the punch stop below.
           If sHinging = "S" Then GoTo BailOut
           Dim sAdd As Single = 0 'measure from the outside edge of the sash to the operator
           Dim oOperatorLocationInstruction As TormeVex.MultilevelBomInstruction
           Dim oOperatorLocationFractInstruction As TormeVex.MultilevelBomInstruction
           Dim sOperatorLocationFractional As String '3 13/16"
           Dim sOpenSplineLength As Single
           Dim sOpenSpline As Single

           sAdd = 0

           Select Case oWindow.SeriesName
               Case Is = "Latitude Series"
                   If oWindow.ProductType.ToString = "Casement" Then
                       ' Casements under 17.5 wide or not rectangular get the short offset; every
                       ' other Latitude casement gets 8.375 from either remaining branch.
                       If oWindow.Width < 17.5 Or oWindow.Shape <> WeltaRia.WindowTypes.Rectangle Then
                           If sVintage = "Truth 14 Series" Then
                               sAdd = 2.75 '2 3/4"
                           Else
                               sAdd = 3.25 '3 1/4" when using a 6.5 Center Operator.
                           End If
                       ElseIf oWindow.Width >= 17.5 Then
                           sAdd = 8.375
                       Else
                           sAdd = 8.375
                       End If
                   ElseIf oWindow.ProductType.ToString = "Awning" Then
                       ' Awnings place the operator at half of the width plus 0.25, e.g. width 30
                       ' gives 30.25 / 2 = 15.125.
                       sAdd = (oWindow.Width + 0.25) / 2
                   End If
               Case Is = "Windquest Series"
                   If oWindow.ProductType.ToString = "Casement" Then
                       ' Only the Roto Hardware vintage varies by width and egress; any other
                       ' vintage gets 8.375 for every width and shape.
                       If sVintage = "Roto Hardware" Then
                           If oWindow.Width < 17.5 Or oWindow.Shape <> WeltaRia.WindowTypes.Rectangle Then
                               sAdd = 2.75 '2 3/4"
                           ElseIf oWindow.Width >= 17.5 And oWindow.Width < 23.5 Then
                               sAdd = 8.4375
                           Else 'width is => 23.5
                               ' At 23.5 and wider, an egress answer of exactly "Yes" gives 3.625;
                               ' any other answer keeps 8.4375.
                               If sEgressHardware = "Yes" Then
                                   sAdd = 3.625
                               Else
                                   sAdd = 8.4375
                               End If
                           End If
                       Else 'Like Latitude
                           If oWindow.Width < 17.5 Or oWindow.Shape <> WeltaRia.WindowTypes.Rectangle Then
                               sAdd = 8.375
                           ElseIf oWindow.Width >= 17.5 And oWindow.Width < 23.5 Then
                               sAdd = 8.375
                           Else
                               sAdd = 8.375
                           End If
                       End If
                   ElseIf oWindow.ProductType.ToString = "Awning" Then
                       If sVintage = "Roto Hardware" Then
                           sAdd = (oWindow.Width + 0.25) / 2

                           ' The punch stop is the same half width less 2.477, e.g. width 30 gives
                           ' 15.125 - 2.477 = 12.648, before it is passed to GeneralMath.Round
                           ' with a 1/32 step and the Down direction.
                           sOpenSplineLength = (oWindow.Width + 0.25) / 2 - 2.477

                           sOpenSpline = TormeVex.GeneralMath.Round(sOpenSplineLength, 0.03125, TormeVex.GeneralMath.RoundDirection.Down)
                           ' Unlike the operator location, this goes through
                           ' AddNewAssemblyInstruction, and it is added before the operator
                           ' location instructions.
                           Me.AddNewAssemblyInstruction(oAssembly, "Punch Stop Location", sOpenSpline)

                       Else 'Like latitude
                           sAdd = (oWindow.Width + 0.25) / 2
                       End If
                   End If
           End Select


           ' A zero distance means no branch matched. Otherwise the decimal value and its
           ' fractional text (1/64 step, nearest, Chr(34) as the inch mark) are added as a pair.
           If sAdd <> 0 Then
               oOperatorLocationInstruction = New TormeVex.MultilevelBomInstruction("Operator Location", sAdd)
               oAssembly.Instructions.Add(oOperatorLocationInstruction)
               sOperatorLocationFractional = TormeVex.GeneralMath.ConvertDecimalToFraction(sAdd, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest) & Chr(34)
               oOperatorLocationFractInstruction = New TormeVex.MultilevelBomInstruction("Operator Location (Fractional Inches)", sOperatorLocationFractional)
               oAssembly.Instructions.Add(oOperatorLocationFractInstruction)
           End If

BailOut:

       End Sub

       ''' <summary>
       ''' Adds the meeting rail location as a rounded decimal and as fractional-inch text, taken
       ''' from the first panel sub-unit whose name and series yield a positive position. Both
       ''' instructions start at "0" and are only added once a position is found, so a window with
       ''' no such panel gets neither.
       ''' </summary>
       Private Sub AddMeetingRailLocationInstruction(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom)
           Dim oMeetingRailLocationInstruction As TormeVex.MultilevelBomInstruction = New TormeVex.MultilevelBomInstruction("Meeting Rail Location", "0")
           Dim oMeetingRailLocationFractInstruction As TormeVex.MultilevelBomInstruction = New TormeVex.MultilevelBomInstruction("Meeting Rail Location (Fractional Inches)", "0")
           Dim sMeetingRailLocationFractional As String '3 13/16"
           Dim oSubUnit As WeltaRia.Window


           Dim sMeetingRail As Single
           Dim lPnlLocation As Single
           Dim lMeetingRailLocationForReportingPurposes As Single

           Dim sHingingScheme As String
           Dim bSingleSlider As Boolean

           sHingingScheme = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Reverse Operation")
           bSingleSlider = CSSharedFunctions.CC_IsSingleSlider(oWindow)


           With oWindow

               lPnlLocation = 0
               lMeetingRailLocationForReportingPurposes = 0
               ' Panels are visited in the order GetByType returns them, and the loop exits on the
               ' first positive result, so at most one pair is added.
               For Each oSubUnit In oWindow.SubUnits.GetByType(WeltaRia.SubUnitTypes.Panel)
                   With oSubUnit
                       Select Case .SubUnitName
                           ' Upper glass uses its vertical start StartY less a series offset, e.g.
                           ' Latitude with StartY 30 gives 30 - 0.296875 = 29.703125. Other series
                           ' leave the value unchanged.
                           Case Is = "Upper Glass"
                               lPnlLocation = .StartY
                               If sMeetingRail <= 0 Then
                                   If oWindow.SeriesName = "Latitude Series" Then
                                       lMeetingRailLocationForReportingPurposes = lPnlLocation - 0.296875
                                   ElseIf oWindow.SeriesName = "Windquest Series" Then
                                       lMeetingRailLocationForReportingPurposes = lPnlLocation - 0.25
                                   End If
                               End If
                           ' Right glass uses StartX, with a larger Latitude offset (0.828125) and
                           ' a smaller Windquest one (0.140625).
                           Case Is = "Right Glass"
                               lPnlLocation = .StartX
                               If sMeetingRail <= 0 Then
                                   If oWindow.SeriesName = "Latitude Series" Then
                                       lMeetingRailLocationForReportingPurposes = lPnlLocation - 0.828125
                                   ElseIf oWindow.SeriesName = "Windquest Series" Then
                                       lMeetingRailLocationForReportingPurposes = lPnlLocation - 0.140625
                                   End If
                               End If
                           ' Center glass subtracts 0.25 from StartX for every series, with no
                           ' series check.
                           Case Is = "Center Glass"
                               lPnlLocation = .StartX
                               lMeetingRailLocationForReportingPurposes = lPnlLocation - 0.25

                       End Select
                   End With
                   ' A zero or negative result, e.g. a StartX of 0.2 less 0.25, adds nothing, and
                   ' the loop moves on to the next panel.
                   If lMeetingRailLocationForReportingPurposes > 0 Then
                       ' Both forms use a 1/64 step with nearest rounding and are computed
                       ' separately from the same unrounded position.
                       oMeetingRailLocationInstruction.Value = TormeVex.GeneralMath.Round(lMeetingRailLocationForReportingPurposes, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest)
                       oAssembly.Instructions.Add(oMeetingRailLocationInstruction)

                       sMeetingRailLocationFractional = TormeVex.GeneralMath.ConvertDecimalToFraction(lMeetingRailLocationForReportingPurposes, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest) & Chr(34)
                       oMeetingRailLocationFractInstruction.Value = sMeetingRailLocationFractional

                       oAssembly.Instructions.Add(oMeetingRailLocationFractInstruction)
                       Exit Sub
                   End If
               Next
           End With


       End Sub


       ''' <summary>
       ''' Adds the fixed frame prep instruction "Remove Fin". The exception is a window whose
       ''' parent common unit has a stacked or T-stacked mull and contains a double hung window. A
       ''' window without a parent common, or with no mulls, always gets it.
       ''' </summary>
       Private Sub Add314FramePrepInstruction(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom)
           Dim oInstruction As TormeVex.MultilevelBomInstruction
           If Not oWindow.ParentCommon Is Nothing Then
               If oWindow.ParentCommon.Mulls.Count > 0 Then
                   Dim oMull As WeltaRia.Mull

                   For Each oMull In oWindow.ParentCommon.Mulls
                       ' The window scan does not depend on the mull, so only the first stacked or
                       ' T-stacked mull matters, and Exit For ends the mull loop after one scan.
                       If oMull.MullType = WeltaRia.MullTypes.Stacked Or oMull.MullType = WeltaRia.MullTypes.TStacked Then
                           'if one of the windows is a double hung
                           Dim oWin As WeltaRia.AWindow
                           For Each oWin In oWindow.ParentCommon.Windows
                               If oWin.ProductType.ToString = "DoubleHung" Then
                                   ' Exit Sub leaves before the instruction is created, so a
                                   ' double hung anywhere in the common unit suppresses it for
                                   ' this window as well.
                                   Exit Sub
                               End If
                           Next
                           Exit For
                       End If

                   Next
               End If
           End If


           ' The doubled quote inside the literal puts a single inch mark in the instruction name.
           oInstruction = New TormeVex.MultilevelBomInstruction("3 1/4"" Frame Prep", "Remove Fin")
           oAssembly.Instructions.Add(oInstruction)

       End Sub

       ''(Sash Rebar Saw Setup Length) rounded to search for instruction - item used.
       Private Sub AddRebarSawSetupCutLenghtInstruction(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal oPart As TormeVex.MultilevelBomPart)
           ' Adds a rebar saw setup cut length to the part, derived from its "Cut Length"
           ' instruction by series, product type, assembly name and orientation. Unlike the other
           ' helpers, these instructions go on the part. A missing cut length ends the sub at
           ' once, and a non-numeric or zero one leaves the length at 0, so nothing is added.
           If oPart.Instructions("Cut Length") Is Nothing Then Exit Sub
           Dim sCutLength As String = CType(oPart.Instructions("Cut Length"), TormeVex.MultilevelBomInstruction).Value
           Dim sCurrentFrameStockLength As Single = 0
           Dim oNewInstruction1 As TormeVex.MultilevelBomInstruction
           Dim oNewInstruction2 As TormeVex.MultilevelBomInstruction

           Dim sNewInstruction1Value As String
           Dim sNewInstruction1FractValue As String

           Dim sCurrentSecondaryFrameStockLength As Single = 0
           Dim sSashRebarRebarSawSetup As Single = 1.875

           If IsNumeric(sCutLength) Then
               sCurrentFrameStockLength = CType(sCutLength, Single)
           End If

           If sCurrentFrameStockLength > 0 Then
               Dim sProductType As String = (oWindow.ProductType).ToString
               Dim sPartAssembly As String = oAssembly.Name

               Dim sPartOrientation As String = ""
               ' Parts without a "Part Orientation" instruction keep an empty orientation and take
               ' the non-horizontal deduction wherever orientation is checked.
               If Not oPart.Instructions("Part Orientation") Is Nothing Then
                   sPartOrientation = CType(oPart.Instructions("Part Orientation"), TormeVex.MultilevelBomInstruction).Value
               End If


               ' Every series except the two named here uses the deduction table. Forgent gets
               ' nothing, and Teutonic takes the addition branch.
               If oWindow.SeriesName <> "Teutonic Series" And oWindow.SeriesName <> "Forgent Series" Then 'Sash banding
                   Select Case sProductType
                       Case Is = "DoubleHung"
                           ' For double hung, horizontal top sash parts lose 1.1875, horizontal
                           ' bottom sash parts lose 1.21875, and vertical ones lose 1.25. A
                           ' horizontal top part cut at 36.5 gives 35.3125. Other assembly names
                           ' leave 0.
                           If sPartAssembly = "Sash - Top" Then

                               If sPartOrientation = "Horizontal" Then
                                   sCurrentSecondaryFrameStockLength = sCurrentFrameStockLength - 1.1875

                               Else
                                   sCurrentSecondaryFrameStockLength = sCurrentFrameStockLength - 1.25

                               End If
                           ElseIf sPartAssembly = "Sash - Bottom" Then
                               If sPartOrientation = "Horizontal" Then
                                   sCurrentSecondaryFrameStockLength = sCurrentFrameStockLength - 1.21875
                               Else
                                   sCurrentSecondaryFrameStockLength = sCurrentFrameStockLength - 1.25
                               End If

                           End If


                       Case Is = "SingleHung"
                           ' Frame parts keep their cut length unchanged; any assembly whose name
                           ' contains "Sash" takes the deduction.
                           If sPartAssembly = "Frame" Then
                               sCurrentSecondaryFrameStockLength = sCurrentFrameStockLength - 0
                           ElseIf sPartAssembly.Contains("Sash") Then

                               If sPartOrientation = "Horizontal" Then
                                   sCurrentSecondaryFrameStockLength = sCurrentFrameStockLength - 1.21875
                               Else
                                   sCurrentSecondaryFrameStockLength = sCurrentFrameStockLength - 1.25
                               End If
                           End If
                       Case Is = "SingleSlider"
                           If sPartAssembly = "Frame" Then
                               sCurrentSecondaryFrameStockLength = sCurrentFrameStockLength - 0
                           ElseIf sPartAssembly.Contains("Sash") Then
                               ' Slider sash parts lose 1.25 whichever orientation is set.
                               If sPartOrientation = "Horizontal" Then
                                   sCurrentSecondaryFrameStockLength = sCurrentFrameStockLength - 1.25
                               Else
                                   sCurrentSecondaryFrameStockLength = sCurrentFrameStockLength - 1.25
                               End If
                           End If
                   End Select

               ElseIf oWindow.SeriesName = "Teutonic Series" Then
                   ' Only parts whose ID starts with this prefix get the 1.875 allowance added.
                   ' For example, a cut length of 40 gives 41.875, and the sum is also written as
                   ' text, "40 + 1.875 =  41.875".
                   If oPart.ID.StartsWith("251886") Then
                       sCurrentSecondaryFrameStockLength = sCurrentFrameStockLength + sSashRebarRebarSawSetup

                       sNewInstruction1Value = sCurrentFrameStockLength & " + " & sSashRebarRebarSawSetup & " =  " & sCurrentSecondaryFrameStockLength
                       oNewInstruction1 = New TormeVex.MultilevelBomInstruction("Cut Length (Rounded) (Fractional Inches)", sNewInstruction1Value)
                       oPart.Instructions.Add(oNewInstruction1)
                   End If
               End If

           End If

           ' A result of 0 or less adds neither instruction; this comes from an unmatched case or
           ' a cut length shorter than its deduction, e.g. 1 - 1.25.
           If sCurrentSecondaryFrameStockLength > 0 Then
               oNewInstruction2 = New TormeVex.MultilevelBomInstruction("Rebar Saw Setup Cut Length", CType(sCurrentSecondaryFrameStockLength, String))
               oPart.Instructions.Add(oNewInstruction2)

               ' The fractional form uses a 1/64 step with nearest rounding and Chr(34) as the
               ' inch mark. The variable that held the Teutonic text instruction is reused here
               ' for a new instruction.
               sNewInstruction1FractValue = TormeVex.GeneralMath.ConvertDecimalToFraction(sCurrentSecondaryFrameStockLength, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest) & Chr(34)
               oNewInstruction1 = New TormeVex.MultilevelBomInstruction("Rebar Saw Setup Cut Length (Fractional Inches)", sNewInstruction1FractValue)
               oPart.Instructions.Add(oNewInstruction1)

           End If

       End Sub


       ''' <summary>
       ''' Marks a sliding door sash assembly as Active, Fixed, Active Primary or Active Secondary
       ''' from its name and the letter code in the Hinging answer. The ElseIf chain stops at the
       ''' first match, so its order settles overlaps, and a name and code pair that no branch
       ''' matches gets no instruction.
       ''' </summary>
       Private Sub AddPanelOperationInstruction_VinylSlidingDoors(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom)
           Dim sWinConfig As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
           Dim oInstruction_Active As TormeVex.MultilevelBomInstruction
           Dim oInstruction_Fixed As TormeVex.MultilevelBomInstruction
           'AF
           'FA
           If (oAssembly.Name = "Sash - Left" And sWinConfig = "AF") _
           Or (oAssembly.Name = "Sash - Right" And sWinConfig = "FA") _
           Or (oAssembly.Name = "Sash - Center" And (sWinConfig = "FAFL" Or sWinConfig = "FAFR")) Then
               oInstruction_Active = New TormeVex.MultilevelBomInstruction("Panel Operation", "Active")
               oAssembly.Instructions.Add(oInstruction_Active)
           ElseIf (oAssembly.Name = "Sash - Left" And (sWinConfig = "FA" Or sWinConfig.Contains("FAAF") Or sWinConfig = "FAFL" Or sWinConfig = "FAFR")) _
           Or (oAssembly.Name = "Sash - Right" And (sWinConfig = "AF" Or sWinConfig.Contains("FAAF") Or sWinConfig = "FAFL" Or sWinConfig = "FAFR")) Then
               ' Contains("FAAF") also matches "FAAFL" and "FAAFR", so a left or right sash in
               ' those codes is marked Fixed here, leaving the center sashes to the last two
               ' branches.
               oInstruction_Fixed = New TormeVex.MultilevelBomInstruction("Panel Operation", "Fixed")
               oAssembly.Instructions.Add(oInstruction_Fixed)
           ElseIf (oAssembly.Name = "Sash - Left" And sWinConfig = "AFFR") _
           Or (oAssembly.Name = "Sash - Right" And sWinConfig = "FFAL") Then
               ' In "AFFR" the left sash is active and in "FFAL" the right one; the other sashes
               ' of those codes fall to the Fixed branch that follows.
               oInstruction_Active = New TormeVex.MultilevelBomInstruction("Panel Operation", "Active")
               oAssembly.Instructions.Add(oInstruction_Active)
           ElseIf (oAssembly.Name = "Sash - Center" And (sWinConfig = "AFFR" Or sWinConfig = "FFAL")) _
           Or (oAssembly.Name = "Sash - Left" And sWinConfig = "FFAL") _
           Or (oAssembly.Name = "Sash - Right" And sWinConfig = "AFFR") Then
               oInstruction_Fixed = New TormeVex.MultilevelBomInstruction("Panel Operation", "Fixed")
               oAssembly.Instructions.Add(oInstruction_Fixed)
           ElseIf (oAssembly.Name = "Sash - Center/Left" And sWinConfig = "FAAFL") _
           Or (oAssembly.Name = "Sash - Center/Right" And sWinConfig = "FAAFR") Then
               ' With two center sashes, the one on the side named by the code's last letter is
               ' Active Primary and the other is Active Secondary. So "FAAFL" makes Center/Left
               ' primary and Center/Right secondary.
               oInstruction_Active = New TormeVex.MultilevelBomInstruction("Panel Operation", "Active Primary")
               oAssembly.Instructions.Add(oInstruction_Active)
           ElseIf (oAssembly.Name = "Sash - Center/Left" And sWinConfig = "FAAFR") _
           Or (oAssembly.Name = "Sash - Center/Right" And sWinConfig = "FAAFL") Then
               oInstruction_Fixed = New TormeVex.MultilevelBomInstruction("Panel Operation", "Active Secondary")
               oAssembly.Instructions.Add(oInstruction_Fixed)
           End If
       End Sub

       ''' <summary>
       ''' Adds a sort number for the sash rebar assembly: 1 for left or bottom, 2 for center,
       ''' center/left or top, and 3 for center/right. The right sash gets the panel count when it
       ''' is known. The instruction is only added when a number other than "0" was chosen.
       ''' </summary>
       Private Sub AddSashRebarAssemblySortInstruction(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom)

           Dim oInstruction As TormeVex.MultilevelBomInstruction
           Dim sProductName As String
           Dim sNumberOfPnlWide As Single 'for customized application only the rest are handled straight out of the software.
           sProductName = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
           sNumberOfPnlWide = 0
           ' The panel count comes from the parent window set's "Number of Panels Wide" layout
           ' question when both exist; otherwise it stays 0 and the product name decides.
           If oWindow.ParentWindowset IsNot Nothing Then
               If oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                   sNumberOfPnlWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
               End If
           End If

           oInstruction = New TormeVex.MultilevelBomInstruction("Sash Rebar Assembly Sort", "0")

           If oAssembly.Name = "Sash - Left" Or oAssembly.Name = "Sash - Bottom" Then
               oInstruction.Value = "1"
           ElseIf oAssembly.Name = "Sash - Center" Or oAssembly.Name = "Sash - Center/Left" Or oAssembly.Name = "Sash - Top" Then
               oInstruction.Value = "2"
           ElseIf oAssembly.Name = "Sash - Center/Right" Then
               oInstruction.Value = "3"
           ElseIf oAssembly.Name = "Sash - Right" Then
               If sNumberOfPnlWide > 0 Then
                   ' A right sash in a set four panels wide gets "4", after the 1 to 3 given to
                   ' the other sashes.
                   oInstruction.Value = CType(sNumberOfPnlWide, String)
               Else
                   ' The name checks mix Contains and exact matches; a name that matches none of
                   ' them leaves "0", so the right sash gets no sort instruction.
                   If sProductName.Contains("Double Slider") Or sProductName = "Single Slider" Then
                       oInstruction.Value = "2"

                   ElseIf sProductName.Contains("Triple Sliders") Or sProductName = "Picture Sliders" Then
                       oInstruction.Value = "3"
                   End If
               End If
           End If
           If oInstruction.Value <> "0" Then
               oAssembly.Instructions.Add(oInstruction)
           End If


       End Sub


#End Region


#End Region

#End Region


   End Class
