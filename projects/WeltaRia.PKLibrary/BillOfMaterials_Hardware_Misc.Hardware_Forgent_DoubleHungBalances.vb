' Builds the double-hung balance hardware for a window's bill of materials and then records where
' the balances and the sash limiter sit on the frame. For each glass sash, the first method takes
' the sash weight and picks the lightest-rated balance from the attribute table that can carry it.
' It then adds one coil part per coil token in that balance, one coil carrier sized to the coil
' count, and the tail clips. For complete units or frame-only orders it also moves hardware-class
' frame parts into a "Frame Hardware" sub-assembly. Only after that does it call the location
' method, which counts the coils in that sub-assembly and turns the sash split type, unit height
' and coil count into position instructions.
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.PKLibrary.SharedLibrary
Imports ZALDETIA.WindowClassLibrary
Imports ZALDETIA.WindowClassLibrary.CalculationLibrary
Imports System.Math
Partial Public Class BillOfMaterials_Hardware_Misc : Inherits VSAPKLibrary
    ''' <summary>
    ''' Only double-hung windows are processed; any other window leaves oMLB untouched. Every
    ''' top-level assembly is visited, but coil parts and the tail clip go only to assemblies named
    ''' "Frame".
    ''' </summary>
    Private Sub Hardware_Forgent_DoubleHungBalances(ByVal SourceWindow As ParadigmPlus.Window, ByVal oMLB As CommonLibrary.MultilevelBom)
        ' A single instruction instance is shared by every part tagged below, marking the original
        ' part after its copy has moved to "Frame Hardware".
        Dim o_RemoveAssembly As MultilevelBomInstruction = New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        Dim oFrameAssy As MultilevelBom
        ' delim is passed unchanged to every CreatePartByLookup call in this method.
        Dim delim As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", SourceWindow.ParentCommon, SourceWindow)
        Dim ProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, SourceWindow)
        ' The "Unit Type" answer decides later whether frame hardware is regrouped and balance
        ' locations are written.
        Dim DHorDS As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        oFrameAssy = SourceWindow.MultiLevelBOM.Item("Unit")
        Dim IsDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(SourceWindow)
        If IsDoubleHung = True Then
            For Each oAssembly As MultilevelBom In oMLB
                If oAssembly.Name = "Frame" Then
                    Dim SeriesModel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
                    Dim FrameSeriesName As String = SourceWindow.SeriesName
                    Dim oMLB_FinalizedParts As New MultilevelBomInstructionList
                    Dim PartText As String = ""
                    Dim oMLB_LoadedParts As New MultilevelBomInstructionList
                    Dim ForgentBalanceHeaderName As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
                    Dim coilCarrierAssemblySearchString As String = ""
                    Dim coilSearchString As String = ""
                    Dim PartNum As String = ""
                    Dim AddlHours As Single = 0
                    Dim numberOfCoils As Integer = 0
                    Dim currentProductName As VSACommon = SourceWindow.ParentCommon
                    ' Each glass sub-unit is one sash. "Upper Glass" drives the top-sash parts and
                    ' "Lower Glass" the bottom-sash parts; for any other sub-unit name
                    ' GlassSashWeight stays 0 and no part text is set.
                    For Each oCoil As ParadigmPlus.Window In CommonConstants.FindSubUnits(SourceWindow, "Glass")
                        Dim GlassSashWeight As Single = 0.0
                        ' The sash weight is stored as an instruction on the frame and also used
                        ' below to choose the balance.
                        If oCoil.SubUnitName = "Upper Glass" Then
                            GlassSashWeight = CSSharedFunctions.CustomValue("CalculateTopSashWeight", Nothing, SourceWindow)
                            oAssembly.Instructions.Add(New MultilevelBomInstruction("Top Sash Weight", GlassSashWeight))
                        ElseIf oCoil.SubUnitName = "Lower Glass" Then
                            GlassSashWeight = CSSharedFunctions.CustomValue("CalculateBottomSashWeight", Nothing, SourceWindow)
                            oAssembly.Instructions.Add(New MultilevelBomInstruction("Bottom Sash Weight", GlassSashWeight))
                        End If
                        ' Segments come only from the first glass entry of the sub-unit; their
                        ' lengths are calculated before their orientations are read.
                        Dim arrSegs() As CompSegment = CalcComLengthHelpers.CalcCompLengths(CalcComLengthHelpers.GetCompSegments(oCoil.glass(0).GlassSegments, oCoil.WindowType, oCoil.Facing), Nothing)
                        arrSegs = CSSharedFunctions.RotateCompSegments(arrSegs)
                        Dim oCompSettingsSideLite As New CompSettings
                        If Not arrSegs Is Nothing Then
                            ' Only left and right side segments carry balances, so one sash
                            ' normally yields one LH and one RH set of coil parts.
                            For Each oSeg As CompSegment In arrSegs
                                Dim orientation As String = oSeg.Orientation.ToString
                                Dim thickness As Single = 0
                                Dim height As Single = 0
                                Dim width As Single = 1.9297
                                Select Case orientation
                                    Case "LeftSide", "RightSide"
                                        'LOOK UP THE BALANCE:
                                        Dim SelectedBalance As String = ""
                                        Dim attributeLookupName As String = "423"
                                        Dim attributeName As String = "Forgent Balance"
                                        Dim SelectedBalanceListPrice As Single = 0
                                        ' Each row of attribute group 423 named "Forgent Balance"
                                        ' holds a balance callout in Attr3 and its rated sash
                                        ' weight in Attr2.
                                        Dim queryString As String = "SELECT Attr3, Attr2 FROM Attributes WHERE GroupID = " & attributeLookupName & " AND Attr1 = '" & attributeName & "'"
                                        Dim oDataTable As DataTable = Nothing
                                        FillAttributeDataset(queryString, oDataTable)
                                        ' This keeps the lightest rating that still covers the
                                        ' sash weight, despite the ListPrice variable name.
                                        ' Example: weight 12 with rows rated 10, 15 and 20 keeps
                                        ' the 15 row. With equal ratings the earlier row stays,
                                        ' because the comparison is strict. Rows whose Attr2 does
                                        ' not parse are skipped.
                                        If GlassSashWeight > 0 Then
                                            For Each oDr As DataRow In oDataTable.Rows
                                                If Not oDr Is Nothing Then
                                                    Dim PotentialSashWeightPartNum As String = oDr("Attr3")
                                                    Dim PotentialSashWeight As Single = 0
                                                    If Single.TryParse(oDr("Attr2"), PotentialSashWeight) Then
                                                        If GlassSashWeight <= PotentialSashWeight AndAlso (PotentialSashWeight < SelectedBalanceListPrice Or SelectedBalance = "") Then
                                                            SelectedBalanceListPrice = PotentialSashWeight
                                                            SelectedBalance = PotentialSashWeightPartNum
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        End If
                                        ' With a zero weight or no row rated high enough, the
                                        ' callout becomes "Custom".
                                        If SelectedBalance = "" Then SelectedBalance = "Custom"
                                        ' The callout is written once per sash. Both sides use the
                                        ' same weight and therefore get the same callout, so the
                                        ' first side's instruction stands.
                                        If oCoil.SubUnitName = "Upper Glass" Then
                                            Dim Instr As New MultilevelBomInstruction("Top Balance Call Out", SelectedBalance)
                                            If oAssembly.Instructions.Item("Top Balance Call Out") Is Nothing Then
                                                oAssembly.Instructions.Add(Instr)
                                            End If
                                        ElseIf oCoil.SubUnitName = "Lower Glass" Then
                                            Dim Instr As New MultilevelBomInstruction("Bottom Balance Call Out", SelectedBalance)
                                            If oAssembly.Instructions.Item("Bottom Balance Call Out") Is Nothing Then
                                                oAssembly.Instructions.Add(Instr)
                                            End If
                                        End If
                                        ' A callout lists its coils separated by "/". Example:
                                        ' "3.5/4.5" gives two coils, parts 1100000184 and
                                        ' 1100000185, each added as its own part with quantity 1.
                                        Dim arrCoilPN() As String = Split(SelectedBalance, "/")
                                        For Each Coil_WindDir As String In arrCoilPN
                                            PartText = ""
                                            PartNum = ""
                                            ' These descriptions begin with "Coil Top" or "Coil
                                            ' Bottom", which is what the location method searches
                                            ' part descriptions for when it counts coils.
                                            If orientation = "LeftSide" And oCoil.SubUnitName = "Upper Glass" Then
                                                PartText = "Coil Top Sash LH"
                                            ElseIf orientation = "RightSide" And oCoil.SubUnitName = "Upper Glass" Then
                                                PartText = "Coil Top Sash RH"
                                            ElseIf orientation = "LeftSide" And oCoil.SubUnitName = "Lower Glass" Then
                                                PartText = "Coil Bottom Sash LH"
                                            ElseIf orientation = "RightSide" And oCoil.SubUnitName = "Lower Glass" Then
                                                PartText = "Coil Bottom Sash RH"
                                            End If
                                            ' Tokens are matched as exact strings, so a token
                                            ' outside this list, such as "Custom", leaves PartNum
                                            ' empty for that lookup.
                                            Select Case Coil_WindDir
                                                Case Is = "3.5" : PartNum = "1100000184"
                                                Case Is = "4.5" : PartNum = "1100000185"
                                                Case Is = "5.5" : PartNum = "1100000186"
                                                Case Is = "6.5" : PartNum = "1100000187"
                                                Case Is = "7.5" : PartNum = "1100000188"
                                                Case Is = "9" : PartNum = "1100000189"
                                                Case Is = "10" : PartNum = "1100000190"
                                            End Select
                                            CreatePartByLookup(oAssembly, "Hardware", "BHDMW", PartNum, PartText, 1, "", "Coils", delim, oMLB_LoadedParts, Nothing)
                                        Next
                                        ' counter is the number of "/"-separated tokens in the
                                        ' callout, that is, the coil count for this side.
                                        Dim counter As Integer = 0
                                        For Each x As String In arrCoilPN
                                            counter += 1
                                        Next
                                        numberOfCoils = counter
                                        Dim oil_quantities As String = ""
                                        ' The coil count picks the carrier: 1 to 4 coils map to
                                        ' Single, Dual, Triple or Quad. Example: "3.5/4.5" on the
                                        ' left of the upper sash gives "Dual Coil Carrier Assembly
                                        ' Top Sash LH", part 1100000193.
                                        If numberOfCoils >= 1 Then
                                            PartText = ""
                                            If orientation = "LeftSide" And oCoil.SubUnitName = "Upper Glass" Then
                                                PartText = " Coil Carrier Assembly Top Sash LH"
                                            ElseIf orientation = "RightSide" And oCoil.SubUnitName = "Upper Glass" Then
                                                PartText = " Coil Carrier Assembly Top Sash RH"
                                            ElseIf orientation = "LeftSide" And oCoil.SubUnitName = "Lower Glass" Then
                                                PartText = " Coil Carrier Assembly Bottom Sash LH"
                                            ElseIf orientation = "RightSide" And oCoil.SubUnitName = "Lower Glass" Then
                                                PartText = " Coil Carrier Assembly Bottom Sash RH"
                                            End If
                                            Select Case numberOfCoils
                                                Case Is = "1"
                                                    oil_quantities = "Single"
                                                    PartNum = "1100000192"
                                                Case Is = "2"
                                                    oil_quantities = "Dual"
                                                    PartNum = "1100000193"
                                                Case Is = "3"
                                                    oil_quantities = "Triple"
                                                    PartNum = "1100000194"
                                                Case Is = "4"
                                                    oil_quantities = "Quad"
                                                    PartNum = "1100000195"
                                            End Select
                                        End If
                                        ' The carrier texts start with a space, so prefixing the
                                        ' quantity word gives readable text. These texts never
                                        ' contain "Coil Top" or "Coil Bottom", so carriers are not
                                        ' counted as coils.
                                        PartText = oil_quantities & PartText
                                        ' Carrier parts go into oMLB_FinalizedParts, while coil
                                        ' parts went into oMLB_LoadedParts.
                                        CreatePartByLookup(oAssembly, "Hardware", "BHDMW", PartNum, PartText, 1, "", "Coil Carrier Assembly", delim, oMLB_FinalizedParts, Nothing)
                                End Select
                            Next
                        End If
                    Next
                    ' Four tail clips are added once per frame assembly, after all sashes,
                    ' whatever the number of coils.
                    PartText = "Constant Force Spring Tail Clip"
                    CreatePartByLookup(oAssembly, "Hardware", "BHDMW", "1100000191", PartText, 4, "", "Constant Force Spring Tail Clip", delim, oMLB_FinalizedParts, Nothing)
                End If
                ' Regrouping and location instructions happen only for these two unit types. For
                ' other unit types the frame keeps its hardware parts in place and gets no balance
                ' locations.
                If DHorDS = "Complete Unit" Or DHorDS = "Frame Only" Then
                    Dim frameHardwareassembly As New MultilevelBom("Frame Hardware", 1)
                    If oAssembly.Name = "Frame" Then
                        For Each part As MultilevelBomPart In oAssembly.Parts
                            Dim partClass As String = ""
                            Dim aVSAOption As String = ""
                            ' A part without a "Part Class" instruction keeps an empty class and
                            ' stays where it is.
                            If Not part.Instructions.Item("Part Class") Is Nothing Then partClass = part.Instructions.Item("Part Class").Value
                            If partClass.Contains("Hardware") Then
                                Dim partCopy As MultilevelBomPart = New MultilevelBomPart
                                ' The copy, not the original, goes into "Frame Hardware" and gets
                                ' the unit location ID. The original stays in the frame, tagged by
                                ' the shared instruction.
                                partCopy = CopyBOMParts(partCopy, part)
                                frameHardwareassembly.Parts.Add(partCopy)
                                part.Instructions.Add(o_RemoveAssembly)
                                AddNewPartInstruction(partCopy, "Unit Location ID", SourceWindow.VisualIndicator)
                            End If
                        Next
                        ' An empty "Frame Hardware" sub-assembly is never attached.
                        If frameHardwareassembly.Parts.Count > 0 Then
                            oAssembly.Add(frameHardwareassembly)
                        End If
                    End If
                    ' This runs after the regrouping because it counts coils only inside "Frame
                    ' Hardware". It is called for every assembly but returns at once for
                    ' assemblies not named "Frame".
                    CreateFrameInstructions_ForgentBalanceAndSashStopLocations(SourceWindow, oAssembly)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Converts sash split type, unit height, lower-glass height and coil counts into top balance,
    ''' bottom balance and sash limiter positions. It adds them to the frame as decimal instructions
    ''' for plain "Double Hung" windows and as fractional-inch instructions whenever any position is
    ''' positive.
    ''' </summary>
    Private Sub CreateFrameInstructions_ForgentBalanceAndSashStopLocations(ByVal oWindow As AWindow, ByRef oAssembly As MultilevelBom)
        If Not oAssembly.Name = "Frame" Then Exit Sub
        Dim AddlText As String = ""
        Dim ProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim DHOrDS As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        Dim ControlDevice As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Window Opening Control Device", False, "")
        Dim WindowType As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim isForgent2_0 As Boolean = False
        If CSSharedFunctions.CC_IsForgent2_0(oWindow) Then isForgent2_0 = True
        Dim unitHeight As Single = oWindow.Height
        Dim SashSplitType As String = ""
        Dim EvenSplit As Boolean = False
        Dim CottageSplit30_6667 As Boolean = False
        Dim CottageSplit50_6 As Boolean = False
        Dim CustomSplit As Boolean = False
        Dim CustomSplit50Below As Boolean = False
        Dim FinalTopPosition As Single = 0
        Dim FinalBottomPosition As Single = 0
        Dim LimiterPosition As Single = 0
        Dim CoilBottomSashLocation As Single = 0
        Dim CoilTopSashLocation As Single = 0
        Dim HasTopCoil As Boolean = False
        Dim HasBottomCoil As Boolean = False
        Dim numberOfCoilsBottom = 0
        Dim numberOfCoilsTop = 0
        Dim LowerGlassHeightDecimal As Single = 0
        Dim customSplitPositionDecimal As Single = 0
        Dim ReverseCottageSplit30_3333 As Boolean = False
        Dim ReverseCottageSplit50_4 As Boolean = False
        ' Studio sash sets and direct sets get no location instructions at all.
        If WindowType = "Double Hung Studio Sash Set" Or WindowType = "Double Hung Direct Set" Then Exit Sub
        ' SashSplitType is always empty at this point, so the split type always comes from the
        ' "Sash Split" dimension answer.
        If SashSplitType Is Nothing Or SashSplitType = "" Then SashSplitType = oWindow.Dimensions.Item("Sash Split").CurrentAnswer.ToString
        ' If several lower-glass sub-units exist, the height of the last one is used.
        For Each oCoil As ParadigmPlus.Window In CommonConstants.FindSubUnits(oWindow, "Glass")
            If oCoil.SubUnitName = "Lower Glass" Then
                LowerGlassHeightDecimal = oCoil.Height
            End If
        Next
        ' Without a split type no position can be derived, so nothing is written.
        If SashSplitType Is Nothing OrElse SashSplitType = "" Then Exit Sub
        ' A custom split value below 50 uses the reverse cottage 2/5 rules, while a value above 50
        ' uses the cottage 2/5 rules. Exactly 50 or 0 selects neither.
        If Not oWindow.Dimensions.Item("Custom Sash Split") Is Nothing Then customSplitPositionDecimal = oWindow.Dimensions.Item("Custom Sash Split").Value
        ' Each coil part counts once per side. A sash with one coil on each side therefore counts
        ' 2, and the count is halved below to give coils per side.
        For Each header As MultilevelBom In oAssembly
            If header.Name = "Frame Hardware" Then
                For Each part As MultilevelBomPart In header.Parts
                    If part.Description.Contains("Coil Top") Then
                        numberOfCoilsTop += 1
                        HasTopCoil = True
                    ElseIf part.Description.Contains("Coil Bottom") Then
                        numberOfCoilsBottom += 1
                        HasBottomCoil = True
                    End If
                Next
            End If
        Next
        Dim TopPosition As Single = 0
        Dim BottomPosition As Single = 0
        ' The sash limiter starts at 11.25 and, like the balances, moves up 1.5 for each extra
        ' coil per side.
        Dim LimiterBasePosition As Single = 11.25
        Dim increment As Single = 1.5
        ' The split type must match these strings exactly; an unmatched type sets no flag and
        ' leaves both positions 0.
        If SashSplitType = "Even" Then
            EvenSplit = True
        End If
        If SashSplitType = "Cottage 1/3 - 2/30.6667" Then
            CottageSplit30_6667 = True
        End If
        If SashSplitType = "Cottage 2/5 - 3/50.6" Then
            CottageSplit50_6 = True
        End If
        If SashSplitType = "Reverse Cottage 2/3 - 1/30.3333" Then
            ReverseCottageSplit30_3333 = True
        End If
        If SashSplitType = "Reverse Cottage 3/5 - 2/50.4" Then
            ReverseCottageSplit50_4 = True
        End If
        If customSplitPositionDecimal > 0 AndAlso customSplitPositionDecimal < 50 Then
            CustomSplit50Below = True
        End If
        If customSplitPositionDecimal > 50 Then
            CustomSplit = True
        End If
        ' The Forgent 2.0 balances use slightly different offsets and fixed values. The blocks run
        ' in order and a later match overwrites an earlier one, for example a custom value above
        ' 50 overrides an even split.
        If isForgent2_0 Then
            'Even Split based on UnitHeight
            If EvenSplit Then
                ' Example: an even split on a 60-inch unit gives a top position of 30 + 5.1875 =
                ' 35.1875 and a bottom position of 30 + 3.3125 = 33.3125. Above 67.5 inches the
                ' bottom position is fixed at 36.6875.
                TopPosition = CSng((unitHeight / 2) + (5 + 3 / 16))
                If unitHeight <= 67.5 Then
                    BottomPosition = CSng((unitHeight / 2) + (3 + 5 / 16))
                Else
                    BottomPosition = 36.6875
                End If
            End If
            'Cottage 1/3, 2/3
            If CottageSplit30_6667 Then
                ' Example: a 60-inch unit gives (60 - 3.631) / 2 + 6.96875 ≈ 35.153 for the top
                ' and 30 + 1.15625 = 31.15625 for the bottom. Reverse cottage 1/3 uses the same
                ' formulas.
                TopPosition = (((unitHeight - 3.631) / 2) + (6 + 31 / 32))
                BottomPosition = CSng((unitHeight / 2) + (1 + 5 / 32))
            End If
            'Cottage 2/5, 3/5
            If CottageSplit50_6 Or CustomSplit Then
                ' The top position follows the lower glass height, while the bottom position is
                ' one of two fixed values chosen at the 62.5-inch unit height.
                TopPosition = CSng(LowerGlassHeightDecimal + 8.522)
                If unitHeight >= 62.5 Then
                    BottomPosition = 35.125
                Else
                    BottomPosition = 26.625
                End If
            End If
            'Reverse Cottage 1/3, 2/3
            If ReverseCottageSplit30_3333 Then
                TopPosition = (((unitHeight - 3.631) / 2) + (6 + 31 / 32))
                BottomPosition = CSng((unitHeight / 2) + (1 + 5 / 32))
            End If
            'Reverse Cottage 2/5, 3/5
            If ReverseCottageSplit50_4 Or CustomSplit50Below Then
                ' In the Forgent 2.0 branch, custom splits below 50 share these offsets. In the
                ' other branch only the named reverse cottage split sets positions, so a custom
                ' value below 50 leaves them 0 there.
                TopPosition = CSng(LowerGlassHeightDecimal + 8.514)
                BottomPosition = CSng(LowerGlassHeightDecimal + 4.475)
            End If
        Else
            'Even Split
            If EvenSplit Then
                ' The offsets match the Forgent 2.0 even split except for the top (5 5/32 rather
                ' than 5 3/16) and the fixed bottom above 67.5 inches (37.125).
                TopPosition = CSng((unitHeight / 2) + (5 + 5 / 32))
                If unitHeight <= 67.5 Then
                    BottomPosition = CSng((unitHeight / 2) + (3 + 5 / 16))
                Else
                    BottomPosition = 37.125
                End If
            End If
            'Cottage 1/3
            If CottageSplit30_6667 Then
                TopPosition = (((unitHeight - 3.631) / 2) + (6 + 31 / 32))
                BottomPosition = CSng((unitHeight / 2) + (1 + 5 / 32))
            End If
            'Cottage 2/5
            If CottageSplit50_6 Or CustomSplit Then
                ' Example: a lower glass height of 25 gives a top position of 33.97. A unit of
                ' 62.5 inches or more gives a bottom position of 36, a shorter one 27.625.
                TopPosition = CSng(LowerGlassHeightDecimal + 8.97)
                If unitHeight >= 62.5 Then
                    BottomPosition = 36
                Else
                    BottomPosition = 27.625
                End If
            End If
            'Reverse Cottage 1/3
            If ReverseCottageSplit30_3333 Then
                TopPosition = (((unitHeight - 3.631) / 2) + (6 + 31 / 32))
                BottomPosition = CSng((unitHeight / 2) + (1 + 5 / 32))
            End If
            'Reverse Cottage 2/5
            If ReverseCottageSplit50_4 Then
                TopPosition = CSng(LowerGlassHeightDecimal + 8.981)
                BottomPosition = CSng(LowerGlassHeightDecimal + 5.831)
            End If
        End If
        'Adjustment for a window opening control device
        If ControlDevice.Contains("Yes") And EvenSplit Then
            ' With an opening control device on an even split, the bottom position is replaced
            ' outright, for both balance types.
            BottomPosition = 0
            If isForgent2_0 Then
                If unitHeight <= 67.5 Then
                    BottomPosition = CSng((unitHeight / 2) + (5 + 7 / 16))
                Else
                    BottomPosition = 34.8125
                End If
            Else
                If unitHeight <= 67.5 Then
                    BottomPosition = CSng((unitHeight / 2) + (5 + 9 / 16))
                Else
                    BottomPosition = 34.75
                End If
            End If
        End If
        ' Halving turns the two-sided count into coils per side. An odd count gives a fractional
        ' value that matches no case below, leaving that final position 0; so does a count of
        ' zero.
        CoilBottomSashLocation = CSng(numberOfCoilsBottom / 2)
        CoilTopSashLocation = CSng(numberOfCoilsTop / 2)
        ' Each coil per side beyond the first raises the position by 1.5. Example: 2 coils per
        ' side on a top position of 35.1875 gives 36.6875.
        Select Case CoilTopSashLocation
            Case Is = 1 : FinalTopPosition = TopPosition
            Case Is = 2 : FinalTopPosition = TopPosition + increment
            Case Is = 3 : FinalTopPosition = TopPosition + (increment * 2)
            Case Is = 4 : FinalTopPosition = TopPosition + (increment * 3)
        End Select
        ' The position is snapped to the nearest 0.015625 step.
        FinalTopPosition = TormeVex.GeneralMath.Round(FinalTopPosition, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest)
        ' Zeroing the step here affects only the bottom balance and the limiter, because the top
        ' position has already been computed.
        If ControlDevice.Contains("Yes") And EvenSplit And unitHeight <= 67.5 Then increment = 0
        Select Case CoilBottomSashLocation
            Case Is = 1 : FinalBottomPosition = BottomPosition
            Case Is = 2 : FinalBottomPosition = BottomPosition + increment
            Case Is = 3 : FinalBottomPosition = BottomPosition + (increment * 2)
            Case Is = 4 : FinalBottomPosition = BottomPosition + (increment * 3)
        End Select
        FinalBottomPosition = TormeVex.GeneralMath.Round(FinalBottomPosition, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest)
        ' The limiter steps with the bottom-sash coil count. Example: 2 coils per side gives 11.25
        ' + 1.5 = 12.75. An unmatched count leaves it 0.
        Select Case CoilBottomSashLocation
            Case Is = 1 : LimiterPosition = LimiterBasePosition
            Case Is = 2 : LimiterPosition = LimiterBasePosition + increment
            Case Is = 3 : LimiterPosition = LimiterBasePosition + (increment * 2)
            Case Is = 4 : LimiterPosition = LimiterBasePosition + (increment * 3)
        End Select
        ' Decimal instructions are written only for a window type of exactly "Double Hung" and
        ' never replace an instruction already present.
        If WindowType = "Double Hung" Then
            Dim oInstr_TopPosition As MultilevelBomInstruction = New MultilevelBomInstruction("Top Balance Location", CStr(FinalTopPosition))
            If oAssembly.Instructions.Item("Top Balance Location") Is Nothing Then
                oAssembly.Instructions.Add(oInstr_TopPosition)
            End If
            Dim oInstr_BottomPosition As MultilevelBomInstruction = New MultilevelBomInstruction("Bottom Balance Location", CStr(FinalBottomPosition))
            If oAssembly.Instructions.Item("Bottom Balance Location") Is Nothing Then
                oAssembly.Instructions.Add(oInstr_BottomPosition)
            End If
            Dim oInstr_LimiterPosition As MultilevelBomInstruction = New MultilevelBomInstruction("Sash Limiter Location", CStr(LimiterPosition))
            If oAssembly.Instructions.Item("Sash Limiter Location") Is Nothing Then
                oAssembly.Instructions.Add(oInstr_LimiterPosition)
            End If
        ElseIf WindowType.Contains("Slider") Then
            FinalTopPosition = 0
            FinalBottomPosition = 0
            LimiterPosition = 0
        End If
        ' This block does not check for existing instructions, so each call that reaches it adds
        ' another set of the three fractional instructions.
        If FinalTopPosition > 0 Or FinalBottomPosition > 0 Or LimiterPosition > 0 Then
            Dim oInstr_TopPositionMetric As MultilevelBomInstruction = New MultilevelBomInstruction("Top Balance Location (Fractional Inches)", CStr(FinalTopPosition))
            ' The decimal value is replaced by a fraction rounded to the nearest 1/16 with a
            ' trailing inch mark, Chr(34).
            oInstr_TopPositionMetric.Value = CommonLibrary.GeneralMath.ConvertDecimalToFraction(FinalTopPosition, 1 / 16, CommonLibrary.GeneralMath.RoundDirection.Nearest) & Chr(34)
            oAssembly.Instructions.Add(oInstr_TopPositionMetric)
            Dim oInstr_BottomPositionMetric As MultilevelBomInstruction = New MultilevelBomInstruction("Bottom Balance Location (Fractional Inches)", CStr(FinalBottomPosition))
            oInstr_BottomPositionMetric.Value = CommonLibrary.GeneralMath.ConvertDecimalToFraction(FinalBottomPosition, 1 / 16, CommonLibrary.GeneralMath.RoundDirection.Nearest) & Chr(34)
            oAssembly.Instructions.Add(oInstr_BottomPositionMetric)
            Dim oInstr_LimiterPositionMetric As MultilevelBomInstruction = New MultilevelBomInstruction("Sash Limiter Location (Fractional Inches)", CStr(LimiterPosition))
            oInstr_LimiterPositionMetric.Value = CommonLibrary.GeneralMath.ConvertDecimalToFraction(LimiterPosition, 1 / 16, CommonLibrary.GeneralMath.RoundDirection.Nearest) & Chr(34)
            oAssembly.Instructions.Add(oInstr_LimiterPositionMetric)
        End If
    End Sub
End Class
