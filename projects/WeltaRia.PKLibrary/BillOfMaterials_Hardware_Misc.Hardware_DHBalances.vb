' Adds window balances and their clutch, clip and pivot-pin hardware to each Jambliner node of a
' double-hung unit's bill of materials. For every glass sub-unit it measures each side jamb by
' building a throwaway part from the sash's component segments. It then looks up a balance in the
' Attributes table by that rounded length and by the sash weight, taking the row with the smallest
' capacity that still carries the weight. The Traditional model, and the Sterling model when the
' Class 5 Balance answer is not Yes, follow separate but parallel paths with their own offsets,
' tables and fallbacks. When no row fits, a special-order custom balance with a generated
' description is added instead. Callouts go both into an instruction list handed to each created
' part and onto the Unit assembly node.
Imports TormeVex

Partial Public Class BillOfMaterials_Hardware_Misc
    Inherits WeltaRia.VSAPKLibrary

#Region "Hardware"

#Region "Balacenes"
    ''' <summary>
    ''' Changes the tree in place: balance nodes are added under each child of oMLB named
    ''' "Jambliner", and hardware parts go under those nodes or under the Jambliner itself.
    ''' Everything else is read from SourceWindow: its question answers, dimensions, glass, shape
    ''' and sub-units. Children with any other name are ignored, and a model other than Traditional
    ''' or Sterling adds nothing.
    ''' </summary>
    Private Sub Hardware_DHBalances(ByVal SourceWindow As WeltaRia.Window, ByVal oMLB As MultilevelBom)
        ' The sequence code is worked out once per call and stamped on every part created below,
        ' balances and hardware alike.
        Dim SequenceCode As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", SourceWindow.ParentCommon, SourceWindow)
        Dim attr2 As String = ""
        Dim PartDescrip As String = ""

        'get parameters
        Dim oUnitMLB As MultilevelBom

        Dim coverColor As String = ""
        Dim clipCallout As String = ""
        Dim balancecolor As String = ""

        ' These three answers are read once, before the loop, and shared by every Jambliner. The
        ' Jambliner answer becomes the color code for the Traditional part lookup, the Sash Limit
        ' Clips answer sets the clip quantity, and the Vintage answer decides whether Traditional
        ' clutches are added.
        coverColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Jambliner", True, "")
        clipCallout = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Sash Limit Clips", True, "")
        balancecolor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Vintage", True, "")

        ' Unit assembly node that receives a copy of each top and bottom sash balance callout
        ' through AddNewAssemblyInstruction, alongside the instruction on the part itself.
        oUnitMLB = SourceWindow.MultiLevelBOM.Item("Unit")
        '------------------------------All------------------------------
        Dim IsRadiusHead As Boolean = CSSharedFunctions.CC_IsRadiusHead(SourceWindow)
        ' Radius-head and geometric flags change the rounding direction of the measured jamb
        ' length, and whether the Custom call height and sash split overrides apply.
        Dim IsGeoDHWindow As Boolean = CSSharedFunctions.CC_IsGeometric(SourceWindow)
        ' Only nodes named exactly "Jambliner" get balances; all other children of oMLB pass
        ' through untouched.
        For Each oMlb1 As MultilevelBom In oMLB
            If oMlb1.Name = "Jambliner" Then
                Dim slidertype As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
                Dim IsPocket As Boolean = CSSharedFunctions.CC_IsPocketWindow(SourceWindow)
                Dim IsSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(SourceWindow)
                Dim IsSingleHungBay As Boolean = CSSharedFunctions.CC_IsSingleHungBay(SourceWindow)
                Dim UnitProdName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, SourceWindow)
                Dim seriesName As String = SourceWindow.SeriesName
                Dim ClutchVal As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Class 5 Balance", True, "")
                ' One instruction list for this Jambliner. It is never cleared, so each part
                ' created later is passed the list with every callout and component name added so
                ' far, across all sub-units and sides.
                Dim MultlevelBomIns As New MultilevelBomInstructionList
                ' In field service the sub-unit being serviced comes from the For Which Sub Unit
                ' question instead. The value drives the side filter below: "Left w/ Balances" or
                ' "Right w/ Balances" keeps one side, while an empty value or one containing "All"
                ' keeps both.
                Dim SubUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
                If CSSharedFunctions.CC_IsFieldService(SourceWindow) Then
                    SubUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "For Which Sub Unit", True, "")
                End If
                ' Second shared list, passed to the geometry helper that builds the temporary
                ' measuring part and to custom special-order balances, which add a
                ' PurchaseDescription instruction to it.
                Dim bomInst As New MultilevelBomInstructionList
                ' Exit Sub leaves the whole method, not just this Jambliner, so any later
                ' Jambliner nodes in oMLB also get no balances.
                If SubUnitType.Contains("w/o Balances") Then
                    Exit Sub
                End If
                'if "Traditional"
                If slidertype = "Traditional" Then
                    Dim PurchaseDesc As String = ""
                    Dim TgtPrf As ParadigmPlus.VSACommon = SourceWindow.ParentCommon
                    Dim LocalBom As MultilevelBom

                    ' One pass per glass sub-unit; the balance and its weight are chosen per sash,
                    ' keyed on the sub-unit names "Upper Glass" and "Lower Glass".
                    For Each TempWindow1 As Window In CommonConstants.FindSubUnits(SourceWindow, "Glass")
                        ' A fresh Balance node is built for each sub-unit, but it joins the
                        ' Jambliner only after the skip checks below, so skipped sashes leave no
                        ' empty node.
                        LocalBom = New MultilevelBom("Balance", 1)
                        LocalBom.Description = "Balance"
                        ' The empty branch skips the upper sash when the window shape is
                        ' Single_Hung. The check below also skips it when the single-hung or
                        ' single-hung bay flags are set, even if the shape differs.
                        If SourceWindow.Shape = WindowTypes.Single_Hung AndAlso TempWindow1.SubUnitName = "Upper Glass" Then
                        Else
                            If IsSingleHung Or IsSingleHungBay Then
                                If TempWindow1.SubUnitName = "Upper Glass" Then
                                    Continue For
                                End If
                            End If
                            oMlb1.Add(LocalBom)

                            ' Sash weight comes from a named custom calculation and is stored on
                            ' the Balance node. It stays 0 for a sub-unit that is neither upper
                            ' nor lower glass, and a weight of 0 makes the table search below skip
                            ' every row, which forces the custom path.
                            Dim TempCalculatedWeight As Single = 0
                            If TempWindow1.SubUnitName = "Upper Glass" Then
                                TempCalculatedWeight = CSSharedFunctions.CustomValue("CalculateTopSashWeight", Nothing, SourceWindow)
                                LocalBom.Instructions.Add(New MultilevelBomInstruction("Top Sash Weight", TempCalculatedWeight))
                            ElseIf TempWindow1.SubUnitName = "Lower Glass" Then
                                TempCalculatedWeight = CSSharedFunctions.CustomValue("CalculateBottomSashWeight", Nothing, SourceWindow)
                                LocalBom.Instructions.Add(New MultilevelBomInstruction("Bottom Sash Weight", TempCalculatedWeight))
                            End If

                            Dim tempcompseg() As CompSegment
                            ' Component segments are built from the first glass of the sub-unit,
                            ' given lengths, then rotated. The loop below handles each side
                            ' segment separately, so a sash with both sides selected produces two
                            ' balances.
                            tempcompseg = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(SharedLibrary.CalcComLengthHelpers.GetCompSegments(TempWindow1.Glass.Item(0).GlassSegments, TempWindow1.WindowType, TempWindow1.Facing), Nothing)
                            tempcompseg = CSSharedFunctions.RotateCompSegments(tempcompseg)

                            Dim TempCompSettings As New CompSettings

                            ' This fixed length is passed as both component lengths to the
                            ' settings helper. It is reset with the offsets at the start of every
                            ' segment, so one side's values never carry into the next.
                            Dim OverallCompLength As Single = 1.9297
                            Dim PartOffsetX As Single = 0
                            Dim PartOffsetY As Single = 0

                            If tempcompseg IsNot Nothing Then
                                For Each TempCompSegment As CompSegment In tempcompseg
                                    Dim TempOrientation As String = TempCompSegment.Orientation.ToString

                                    PartOffsetX = 0
                                    PartOffsetY = 0
                                    OverallCompLength = 1.9297

                                    ' Side filter. VB's Or and And do not short-circuit, but every
                                    ' operand is a plain comparison, so only the truth table
                                    ' matters. Left-only or right-only sub-unit types keep the
                                    ' matching side; an empty type or one containing "All" keeps
                                    ' both; top and bottom segments are always dropped.
                                    If (SubUnitType = "Left w/ Balances" And TempOrientation = "LeftSide") Or (SubUnitType = "Right w/ Balances" And TempOrientation = "RightSide") Or ((SubUnitType = "" Or SubUnitType.Contains("All")) And (TempOrientation = "LeftSide" Or TempOrientation = "RightSide")) Then
                                        Select Case TempOrientation
                                            Case "LeftSide", "RightSide"
                                                Dim LookUpValue As Single = 0
                                                ' The X/Y offsets feed the geometry helper and
                                                ' change the measured cut length. Upper glass always
                                                ' uses X -3.15625, with Y 0 for single hung, full
                                                ' tilt out and hex bay but 2.15625 for trapezoid bay
                                                ' and every other shape. Lower glass uses 0.5 and
                                                ' 0.5 everywhere.
                                                If SourceWindow.Shape = WindowTypes.Single_Hung Then
                                                    Select Case TempWindow1.SubUnitName
                                                        Case "Upper Glass"
                                                            PartOffsetX = -3.15625
                                                            PartOffsetY = 0
                                                        Case "Lower Glass"
                                                            PartOffsetX = 0.5
                                                            PartOffsetY = 0.5
                                                    End Select
                                                ElseIf SourceWindow.Shape = WindowTypes.Full_Tilt_Out Then

                                                    Select Case TempWindow1.SubUnitName
                                                        Case "Upper Glass"
                                                            PartOffsetX = -3.15625
                                                            PartOffsetY = 0
                                                        Case "Lower Glass"
                                                            PartOffsetX = 0.5
                                                            PartOffsetY = 0.5
                                                    End Select
                                                ElseIf SourceWindow.Shape = WindowTypes.Hex_Bay Then

                                                    Select Case TempWindow1.SubUnitName
                                                        Case "Upper Glass"
                                                            PartOffsetX = -3.15625
                                                            PartOffsetY = 0
                                                        Case "Lower Glass"
                                                            PartOffsetX = 0.5
                                                            PartOffsetY = 0.5
                                                    End Select
                                                ElseIf SourceWindow.Shape = WindowTypes.Trapezoid_Bay Then

                                                    Select Case TempWindow1.SubUnitName
                                                        Case "Upper Glass"
                                                            PartOffsetX = -3.15625
                                                            PartOffsetY = 2.15625
                                                        Case "Lower Glass"
                                                            PartOffsetX = 0.5
                                                            PartOffsetY = 0.5
                                                    End Select
                                                Else 'Rest
                                                    Select Case TempWindow1.SubUnitName
                                                        Case "Upper Glass"
                                                            PartOffsetX = -3.15625
                                                            PartOffsetY = 2.15625
                                                        Case "Lower Glass"
                                                            PartOffsetX = 0.5
                                                            PartOffsetY = 0.5
                                                    End Select
                                                End If

                                                ' Scratch BOM that is never attached to the tree. It
                                                ' exists only so CreatePartGeoBOM_CreatePart can add
                                                ' a part whose Cut Length instruction becomes the
                                                ' table lookup value.
                                                Dim TempBomObject As New MultilevelBom("Temp Asssembly", 1)
                                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, PartOffsetX, OverallCompLength, PartOffsetY, OverallCompLength, "", "", "", "", "", "", "", "", "", "", "", "", "", "", TempCompSettings)
                                                ' If the helper returns anything other than True,
                                                ' LookUpValue stays 0 unless an override below sets
                                                ' it. Only table rows whose Attr2 parses to 0 can
                                                ' then match.
                                                If CSSharedFunctions.CreatePartGeoBOM_CreatePart("Temp", "Temp", "Temp", "Temp", 0, TempCompSettings, TempWindow1, TempBomObject, tempcompseg, TempCompSegment, bomInst) = True Then

                                                    ' And binds tighter than Or here, so the test reads:
                                                    ' not a rectangle, and either upper glass or
                                                    ' single-hung lower glass. Those cases round the cut
                                                    ' length down to one decimal; every other case
                                                    ' rounds it up.
                                                    If Not (SourceWindow.Shape = WindowTypes.Rectangle) And (TempWindow1.SubUnitName = "Upper Glass" Or SourceWindow.Shape = WindowTypes.Single_Hung And TempWindow1.SubUnitName = "Lower Glass") Then
                                                        ' Reads the Cut Length of the last part in the
                                                        ' scratch BOM, which is the part the helper just
                                                        ' added.
                                                        LookUpValue = SharedLibrary.MathHelpers.Round(GetInstructionValues_Numeric(TempBomObject.Parts.Item(TempBomObject.Parts.Count - 1).Instructions("Cut Length")), 1, TormeVex.GeneralMath.RoundDirection.Down)
                                                    Else
                                                        LookUpValue = SharedLibrary.MathHelpers.Round(GetInstructionValues_Numeric(TempBomObject.Parts.Item(TempBomObject.Parts.Count - 1).Instructions("Cut Length")), 1, TormeVex.GeneralMath.RoundDirection.Up)
                                                    End If

                                                End If
                                                Dim ClassOneCallout As String = ""
                                                Dim TableName As String = ""
                                                Dim GroupID As String = ""
                                                Dim attr4 As Single = 0

                                                ' Group 446 with table name "506
                                                ' Balance-Traditional" selects the candidate rows.
                                                ' AttrValue holds the balance callout, Attr2 the
                                                ' jamb length and Attr3 the weight it carries, as
                                                ' used by the selection loop below.
                                                GroupID = "446"
                                                TableName = "506 Balance-Traditional"

                                                If GroupID = "" Or GroupID = Nothing Then Exit Sub
                                                Dim SelQuery As String = "SELECT AttrValue, Attr2, Attr3 FROM Attributes WHERE GroupID = " & GroupID & " AND Attr1 = '" & TableName & "'"
                                                Dim datatab As DataTable = Nothing
                                                ' Fills datatab with the query result; the loop
                                                ' below reads its Rows directly.
                                                FillAttributeDataset(SelQuery, datatab)

                                                Dim AttrValue As Single = 0
                                                Dim RowCallout As String = ""
                                                Dim attr2Value As Single = 0
                                                Dim attr3 As Single = 0

                                                Dim CallHeightDim As ParadigmPlus.Dimension = SourceWindow.Dimensions("Call Height")
                                                Dim LowSashLeg As Single = 0
                                                Dim UpperSashLeg As Single = 0
                                                ' Custom call heights on plain windows ignore the
                                                ' measured cut length. The sub-unit height, rounded
                                                ' to two decimals, is used with one inch subtracted
                                                ' for the upper sash or added for the lower. For
                                                ' example, an upper sash 30 high looks up 29, and a
                                                ' lower sash 30 high looks up 31.
                                                If CallHeightDim.CurrentAnswer.BackendName.Contains("Custom") And Not (IsRadiusHead Or IsGeoDHWindow) Then
                                                    If TempWindow1.SubUnitName = "Upper Glass" Then
                                                        UpperSashLeg = SharedLibrary.MathHelpers.Round(TempWindow1.Height, 2, TormeVex.GeneralMath.RoundDirection.Down)
                                                        LookUpValue = UpperSashLeg - 1
                                                    Else
                                                        LowSashLeg = SharedLibrary.MathHelpers.Round(TempWindow1.Height, 2, TormeVex.GeneralMath.RoundDirection.Up)
                                                        LookUpValue = LowSashLeg + 1
                                                    End If
                                                End If

                                                Dim SashSplitDim As ParadigmPlus.Dimension = SourceWindow.Dimensions("Sash Split")
                                                Dim customWidth As Single = 0
                                                Dim customHeight As Single = 0

                                                ' This check runs after the call height override, so
                                                ' for lower glass on a Cottage or "Custom" sash
                                                ' split it wins. The lookup value becomes the
                                                ' sub-unit height rounded up to two decimals plus 1,
                                                ' whether or not the call height was custom.
                                                If (SashSplitDim.CurrentAnswer.BackendName.Contains("Cottage") Or SashSplitDim.CurrentAnswer.BackendName = "Custom") AndAlso TempWindow1.SubUnitName = "Lower Glass" Then

                                                    Dim LowerGlassWidth As Single = 0
                                                    LowerGlassWidth = SharedLibrary.MathHelpers.Round(TempWindow1.Height, 2, TormeVex.GeneralMath.RoundDirection.Up)
                                                    LookUpValue = LowerGlassWidth + 1
                                                End If

                                                ' Picks the row with the smallest carrying capacity
                                                ' that fits. Attr2 must equal the lookup value
                                                ' exactly and the weight must not exceed Attr3; the
                                                ' first such row is taken, then replaced only by a
                                                ' row with a smaller Attr3. For example, with weight
                                                ' 18 and matching rows of capacity 15, 20 and 25,
                                                ' the 15 row is too light, 20 is chosen and 25 is
                                                ' not smaller.
                                                For Each AttrDatRow As DataRow In datatab.Rows
                                                    If AttrDatRow IsNot Nothing AndAlso TempCalculatedWeight > 0 Then
                                                        RowCallout = CStr(AttrDatRow.Item("AttrValue"))
                                                        ' Rows whose Attr2 or Attr3 does not parse as a
                                                        ' Single are skipped. Both TryParse calls always run
                                                        ' because And does not short-circuit.
                                                        If Single.TryParse(CStr(AttrDatRow.Item("Attr2")), attr2Value) And Single.TryParse(CStr(AttrDatRow.Item("Attr3")), attr3) Then
                                                            If attr2Value = LookUpValue AndAlso TempCalculatedWeight <= attr3 AndAlso (attr3 < attr4 Or ClassOneCallout = "") Then
                                                                attr4 = attr3
                                                                ClassOneCallout = RowCallout
                                                            End If
                                                        End If
                                                    End If
                                                Next

                                                If ClassOneCallout <> "" Then
                                                    ' A callout may list several balances separated by
                                                    ' "/". Each piece yields its own callout instruction
                                                    ' and part, and a callout without "/" gives one
                                                    ' piece.
                                                    Dim Clutch() As String = Split(ClassOneCallout, "/")
                                                    For Each val As String In Clutch
                                                        ' The piece is the purchase description only for a
                                                        ' sub-unit that is neither upper nor lower glass.
                                                        ' Otherwise it is replaced by a fixed side-and-sash
                                                        ' label, for example "Balance Top Sash LH" for the
                                                        ' left side of the upper glass.
                                                        PurchaseDesc = val
                                                        If TempOrientation = "LeftSide" And TempWindow1.SubUnitName = "Upper Glass" Then
                                                            PurchaseDesc = "Balance Top Sash LH"
                                                        ElseIf TempOrientation = "RightSide" And TempWindow1.SubUnitName = "Upper Glass" Then
                                                            PurchaseDesc = "Balance Top Sash RH"
                                                        ElseIf TempOrientation = "LeftSide" And TempWindow1.SubUnitName = "Lower Glass" Then
                                                            PurchaseDesc = "Balance Bottom Sash LH"
                                                        ElseIf TempOrientation = "RightSide" And TempWindow1.SubUnitName = "Lower Glass" Then
                                                            PurchaseDesc = "Balance Bottom Sash RH"
                                                        End If
                                                        ' Second lookup, group 428 in the same table, turns
                                                        ' the chosen callout into a part code. A row matches
                                                        ' when its Attr2 equals the whole callout, not the
                                                        ' current piece, and its Attr3 equals the color
                                                        ' code.
                                                        GroupID = "428"
                                                        TableName = "506 Balance-Traditional"
                                                        SelQuery = "SELECT AttrValue, Attr2, Attr3 FROM Attributes WHERE GroupID = " & GroupID & " AND Attr1 = '" & TableName & "'"
                                                        Dim balanceColor_bk As String = ""
                                                        Dim clutchSKU As String = ""

                                                        ' Only Beige and White map to a color code. Any
                                                        ' other Jambliner answer leaves the code empty, so
                                                        ' only rows whose Attr3 is empty can match.
                                                        If coverColor = "Beige" Then
                                                            balanceColor_bk = "BG"
                                                        ElseIf coverColor = "White" Then
                                                            balanceColor_bk = "WH"
                                                        End If

                                                        ' PartDescrip is cleared for each piece, and when
                                                        ' several rows match, the last one read wins. If
                                                        ' none match, the part is created with an empty
                                                        ' description.
                                                        PartDescrip = ""
                                                        FillAttributeDataset(SelQuery, datatab)
                                                        For Each row As DataRow In datatab.Rows
                                                            If row IsNot Nothing Then
                                                                attr2 = CStr(row("Attr2"))

                                                                clutchSKU = CStr(row("Attr3"))
                                                                Dim Val1 As String = CStr(row("AttrValue"))
                                                                If attr2 = ClassOneCallout AndAlso clutchSKU = balanceColor_bk Then
                                                                    PartDescrip = Val1
                                                                End If

                                                            End If
                                                        Next
                                                        ' The callout instruction is added to the shared
                                                        ' list and also to the Unit assembly, with the piece
                                                        ' as the value. Upper glass records a top sash
                                                        ' callout and lower glass a bottom sash callout.
                                                        If TempWindow1.SubUnitName = "Upper Glass" Then
                                                            MultlevelBomIns.Add(New MultilevelBomInstruction("Top Sash Balance Callout", val))
                                                            AddNewAssemblyInstruction(oUnitMLB, "Top Sash Balance Callout", val)
                                                        ElseIf TempWindow1.SubUnitName = "Lower Glass" Then
                                                            MultlevelBomIns.Add(New MultilevelBomInstruction("Bottom Sash Balance Callout", val))
                                                            AddNewAssemblyInstruction(oUnitMLB, "Bottom Sash Balance Callout", val)
                                                        End If

                                                        ' Both branches create the same part. The only
                                                        ' difference is that the upper sash of a Rectangle
                                                        ' shape gets no Component Part Name instruction
                                                        ' added to the shared list before the call.
                                                        If Not (TempWindow1.SubUnitName = "Upper Glass" And SourceWindow.Shape = WindowTypes.Rectangle) Then

                                                            MultlevelBomIns.Add(New MultilevelBomInstruction("Component Part Name", PurchaseDesc))
                                                            CreatePartByLookup(LocalBom, "Hardware", "BBL", PartDescrip, PurchaseDesc, 1, "", "Balance", SequenceCode, MultlevelBomIns, Nothing)
                                                        Else
                                                            CreatePartByLookup(LocalBom, "Hardware", "BBL", PartDescrip, PurchaseDesc, 1, "", "Balance", SequenceCode, MultlevelBomIns, Nothing)
                                                        End If

                                                        ' Clutches are added only for a left-only or
                                                        ' right-only sub-unit type containing "Balances" and
                                                        ' the Vintage answer "Pre-#904". They go on the
                                                        ' Jambliner node rather than the Balance node, one
                                                        ' per piece.
                                                        If SubUnitType.Contains("Balances") AndAlso (SubUnitType.Contains("Left") Or SubUnitType.Contains("Right")) AndAlso balancecolor = "Pre-#904" Then
                                                            Dim IsREGClip As Boolean = val.Contains("REG")
                                                            ' "XHD" also contains "HD", so the HD test excludes
                                                            ' it explicitly. REG is checked first, so a piece
                                                            ' containing both REG and HD gets the REG clutch,
                                                            ' and a piece with none of the three gets no clutch.
                                                            Dim IsHDClip As Boolean = val.Contains("HD") AndAlso Not val.Contains("XHD")
                                                            Dim IsXHDClip As Boolean = val.Contains("XHD")

                                                            If IsREGClip Then
                                                                CreatePartByLookup(oMlb1, "Hardware", "BBL", "5073160", "Clutch " & PurchaseDesc, 1, "", "Clutch", SequenceCode, MultlevelBomIns, Nothing)
                                                            ElseIf IsHDClip Then
                                                                CreatePartByLookup(oMlb1, "Hardware", "BBL", "5072730", "Clutch " & PurchaseDesc, 1, "", "Clutch", SequenceCode, MultlevelBomIns, Nothing)
                                                            ElseIf IsXHDClip Then
                                                                CreatePartByLookup(oMlb1, "Hardware", "BBL", "5073020", "Clutch " & PurchaseDesc, 1, "", "Clutch", SequenceCode, MultlevelBomIns, Nothing)
                                                            End If
                                                        End If
                                                    Next
                                                Else
                                                    ' In this branch no row matched, so the callout is
                                                    ' always empty here. It always becomes "Custom", and
                                                    ' the custom description below is always built.
                                                    If ClassOneCallout = "" Then ClassOneCallout = "Custom"
                                                    ' Each pass overwrites the size, so the description
                                                    ' uses the last glass of the whole window rounded up
                                                    ' to two decimals, not the current sub-unit. A
                                                    ' window with no glass gives 0 X 0.
                                                    For Each GlObj As ParadigmPlus.Glass In SourceWindow.Glass
                                                        customWidth = SharedLibrary.MathHelpers.Round(GlObj.Width, 2, TormeVex.GeneralMath.RoundDirection.Up)
                                                        customHeight = SharedLibrary.MathHelpers.Round(GlObj.Height, 2, TormeVex.GeneralMath.RoundDirection.Up)
                                                    Next
                                                    If ClassOneCallout = "Custom" Then
                                                        ' Builds text of the form "Custom Balance, (TBD (GS
                                                        ' width X height ))" from the glass size found
                                                        ' above.
                                                        PurchaseDesc = "Custom Balance,"
                                                        PurchaseDesc = PurchaseDesc & " (TBD "
                                                        PurchaseDesc = PurchaseDesc & "(GS "
                                                        PurchaseDesc = PurchaseDesc & customWidth
                                                        PurchaseDesc = PurchaseDesc & " X "
                                                        PurchaseDesc = PurchaseDesc & customHeight
                                                        PurchaseDesc = PurchaseDesc & " ))"
                                                    End If

                                                    ' The description goes into the shared geometry
                                                    ' instruction list and the part is created under the
                                                    ' generic "Hardware - Balances" code. The newest
                                                    ' part on the Balance node, the one just created, is
                                                    ' then flagged as special order.
                                                    bomInst.Add(New MultilevelBomInstruction("PurchaseDescription", CStr(PurchaseDesc)))
                                                    CreatePartByLookup(LocalBom, "Hardware", "BBL", "Hardware - Balances", PurchaseDesc, 1, "", "Balance", SequenceCode, bomInst, Nothing)
                                                    Dim bp As MultilevelBomPart = LocalBom.Parts.Item(LocalBom.Parts.Count - 1)
                                                    If bp IsNot Nothing Then
                                                        bp.SpecialOrder = True
                                                    End If
                                                End If
                                        End Select
                                    End If
                                Next
                            End If
                        End If
                    Next
                    ' Sash limit clips apply only to the Traditional model and are added once per
                    ' Jambliner after all sub-units. Any answer other than "None" or empty adds 2
                    ' clips, and "Top and Bottom" adds 4.
                    If Not (clipCallout = "None" Or clipCallout = "") Then
                        Dim part_clipQty As Integer = 2
                        If clipCallout = "Top and Bottom" Then part_clipQty = 4
                        PurchaseDesc = "Sash Limit Clip"
                        MultlevelBomIns.Add(New MultilevelBomInstruction("Component Part Name", "Sash Limit Clip"))
                        CreatePartByLookup(oMlb1, "Hardware", "BBL", "5133290", PurchaseDesc, part_clipQty, "", "Clutch", SequenceCode, MultlevelBomIns, Nothing)
                    End If
                ElseIf slidertype = "Sterling" And (Not ClutchVal = "Yes") Then
                    Dim PurchaseDesc As String = ""
                    ' Counts the side balances handled across all sub-units of this Jambliner,
                    ' including custom ones. It sets the pivot pin clutch quantity at the end.
                    Dim partQty As Integer = 0
                    Dim TgtPrf As ParadigmPlus.VSACommon = SourceWindow.ParentCommon
                    Dim LocalBom As MultilevelBom

                    For Each TempWindow1 As Window In CommonConstants.FindSubUnits(SourceWindow, "Glass")
                        LocalBom = New MultilevelBom("Balance", 1)
                        LocalBom.Description = "Balance"
                        ' Unlike the Traditional path, only the Single_Hung shape skips the upper
                        ' sash here; the single-hung flags are not consulted.
                        If SourceWindow.Shape = WindowTypes.Single_Hung AndAlso TempWindow1.SubUnitName = "Upper Glass" Then
                        Else
                            oMlb1.Add(LocalBom)

                            Dim TempCalculatedWeight As Single = 0
                            If TempWindow1.SubUnitName = "Upper Glass" Then
                                ' Sterling pads the calculated sash weight by 5 percent and rounds
                                ' up to one decimal before any lookup. For example, a weight of 20
                                ' becomes 21.0, and the padded value is also what gets stored on
                                ' the Balance node.
                                TempCalculatedWeight = SharedLibrary.MathHelpers.Round(CSSharedFunctions.CustomValue("CalculateTopSashWeight", Nothing, SourceWindow) * 1.05, 1, TormeVex.GeneralMath.RoundDirection.Up)
                                LocalBom.Instructions.Add(New MultilevelBomInstruction("Top Sash Weight", TempCalculatedWeight))
                            ElseIf TempWindow1.SubUnitName = "Lower Glass" Then
                                TempCalculatedWeight = SharedLibrary.MathHelpers.Round(CSSharedFunctions.CustomValue("CalculateBottomSashWeight", Nothing, SourceWindow) * 1.05, 1, TormeVex.GeneralMath.RoundDirection.Up)
                                LocalBom.Instructions.Add(New MultilevelBomInstruction("Bottom Sash Weight", TempCalculatedWeight))
                            End If

                            Dim tempcompseg() As CompSegment
                            tempcompseg = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(SharedLibrary.CalcComLengthHelpers.GetCompSegments(TempWindow1.Glass.Item(0).GlassSegments, TempWindow1.WindowType, TempWindow1.Facing), Nothing)
                            tempcompseg = CSSharedFunctions.RotateCompSegments(tempcompseg)

                            Dim TempCompSettings As New CompSettings
                            Dim SashSplitDim As ParadigmPlus.Dimension = SourceWindow.Dimensions("Sash Split")
                            Dim CustomSashSplit As ParadigmPlus.Dimension = SourceWindow.Dimensions("Custom Sash Split")

                            'Check for radius in square out
                            Dim rSqu As Boolean = CSSharedFunctions.CC_IsRadiusInSquareOut(SourceWindow)
                            ' For a radius-in-square-out upper sash, the real glass segments are
                            ' replaced by those of a plain rectangle with the sub-unit's position
                            ' and size. The jamb is then measured as straight sides.
                            If rSqu And TempWindow1.SubUnitName = "Upper Glass" Then
                                'Unit has radius in square out
                                Dim GSGeoParam_1 As GeneralShapeParametric = Nothing
                                GSGeoParam_1 = New GeneralShapeParametric
                                Dim HoleUnit As New ParadigmPlus.Window
                                GSGeoParam_1.Shape = ExtendedShapes.Rectangle
                                GSGeoParam_1.StartX = TempWindow1.StartX
                                GSGeoParam_1.StartY = TempWindow1.StartY
                                GSGeoParam_1.Width = TempWindow1.Width
                                GSGeoParam_1.Height = TempWindow1.Height
                                GSGeoParam_1.GenerateComponentsFromShape()
                                HoleUnit.ADP = GSGeoParam_1
                                tempcompseg = SharedLibrary.CalcComLengthHelpers.GetConfigurationsCompSegs(New WeltaRia.WindowList(New WeltaRia.Window() {HoleUnit}), True, True, False)
                            ElseIf IsRadiusHead And TempWindow1.SubUnitName = "Lower Glass" Then
                                If SashSplitDim IsNot Nothing AndAlso SashSplitDim.CurrentAnswer IsNot Nothing Then
                                    If SashSplitDim.CurrentAnswer.BackendName.Contains("Reverse") OrElse (SashSplitDim.CurrentAnswer.BackendName.Contains("Custom") AndAlso CustomSashSplit IsNot Nothing AndAlso CustomSashSplit.Value < 50) Then
                                        Dim GSGeoParam_1 As GeneralShapeParametric = Nothing
                                        GSGeoParam_1 = New GeneralShapeParametric
                                        Dim HoleUnit As New ParadigmPlus.Window
                                        GSGeoParam_1.Shape = ExtendedShapes.Rectangle
                                        GSGeoParam_1.StartX = TempWindow1.StartX
                                        GSGeoParam_1.StartY = TempWindow1.StartY
                                        GSGeoParam_1.Width = TempWindow1.Width
                                        Dim FirstHeight As Single = SourceWindow.Glass(0).Height
                                        Dim SecondHeight As Single = SourceWindow.Glass(1).Height
                                        GSGeoParam_1.Height = SharedLibrary.MathHelpers.Round((FirstHeight + SecondHeight) / 2, 2, TormeVex.GeneralMath.RoundDirection.Down)
                                        GSGeoParam_1.GenerateComponentsFromShape()
                                        HoleUnit.ADP = GSGeoParam_1
                                        tempcompseg = SharedLibrary.CalcComLengthHelpers.GetConfigurationsCompSegs(New WeltaRia.WindowList(New WeltaRia.Window() {HoleUnit}), True, True, False)
                                    End If
                                End If
                            End If


                            ' If no segments were produced, this sub-unit adds nothing beyond its
                            ' Balance node and weight instruction, and partQty is not raised.
                            If tempcompseg IsNot Nothing Then
                                Dim OverallCompLength As Single = 1.9297
                                Dim PartOffsetX As Single = 0
                                Dim PartOffsetY As Single = 0

                                For Each TempCompsegment As CompSegment In tempcompseg
                                    Dim TempOrientation As String = TempCompsegment.Orientation.ToString

                                    PartOffsetX = 0
                                    PartOffsetY = 0
                                    OverallCompLength = 1.9297

                                    Dim OffsetY_CH As Single = 0

                                    ' The reference height uses the visible Frame Radius value
                                    ' when there is one. Otherwise it is the window height minus
                                    ' the Frame Short Side, or the full height when that dimension
                                    ' is absent. It only changes the single-hung lower-sash Y
                                    ' offset below.
                                    If SourceWindow.Dimensions("Frame Radius") IsNot Nothing AndAlso SourceWindow.Dimensions("Frame Radius").Visible Then
                                        OffsetY_CH = SourceWindow.Dimensions("Frame Radius").Value
                                    Else
                                        Dim vShortSide As Single = 0
                                        Dim vHeight As Single = SourceWindow.Height
                                        If SourceWindow.Dimensions("Frame Short Side") IsNot Nothing Then
                                            vShortSide = SourceWindow.Dimensions("Frame Short Side").Value
                                        End If
                                        OffsetY_CH = vHeight - vShortSide
                                    End If

                                    ' Same side filter as the Traditional path: one side for
                                    ' left-only or right-only sub-unit types, both sides for an
                                    ' empty type or one containing "All".
                                    If (SubUnitType = "Left w/ Balances" And TempOrientation = "LeftSide") Or (SubUnitType = "Right w/ Balances" And TempOrientation = "RightSide") Or ((SubUnitType = "" Or SubUnitType.Contains("All")) And (TempOrientation = "LeftSide" Or TempOrientation = "RightSide")) Then
                                        Select Case TempOrientation
                                            Case "LeftSide", "RightSide"

                                                Dim cjb As Single = 0
                                                ' Sterling offsets differ from Traditional.
                                                ' Single-hung lower glass uses Y -1.5 when the
                                                ' reference height is under 14.75 and -6 otherwise.
                                                ' Full tilt out uses 1/1 for both sashes, while full
                                                ' tilt in and every other shape use X -1 for the
                                                ' upper sash and 1/1 for the lower.
                                                If SourceWindow.Shape = WindowTypes.Single_Hung Then
                                                    Select Case TempWindow1.SubUnitName
                                                        Case "Upper Glass"

                                                            PartOffsetX = 1
                                                            PartOffsetY = 1

                                                        Case "Lower Glass"

                                                            PartOffsetX = 1
                                                            If (OffsetY_CH < 14.75) Then
                                                                PartOffsetY = -1.5
                                                            Else
                                                                PartOffsetY = -6
                                                            End If

                                                    End Select

                                                ElseIf SourceWindow.Shape = WindowTypes.Full_Tilt_Out Then
                                                    Select Case TempWindow1.SubUnitName
                                                        Case "Upper Glass"

                                                            PartOffsetX = 1
                                                            PartOffsetY = 1

                                                        Case "Lower Glass"

                                                            PartOffsetX = 1
                                                            PartOffsetY = 1

                                                    End Select
                                                ElseIf SourceWindow.Shape = WindowTypes.Full_Tilt_In Then
                                                    Select Case TempWindow1.SubUnitName
                                                        Case "Upper Glass"

                                                            PartOffsetX = -1
                                                            PartOffsetY = 1

                                                        Case "Lower Glass"

                                                            PartOffsetX = 1
                                                            PartOffsetY = 1

                                                    End Select

                                                Else
                                                    Select Case TempWindow1.SubUnitName
                                                        Case "Upper Glass"

                                                            PartOffsetX = -1
                                                            PartOffsetY = 1

                                                        Case "Lower Glass"

                                                            PartOffsetX = 1
                                                            PartOffsetY = 1

                                                    End Select
                                                End If

                                                Dim TempBomObject As New MultilevelBom("Temp Asssembly", 1)
                                                CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, PartOffsetX, OverallCompLength, PartOffsetY, OverallCompLength, "", "", "", "", "", "", "", "", "", "", "", "", "", "", TempCompSettings)
                                                ' As in the Traditional path, the scratch part only
                                                ' yields a Cut Length. Here it is rounded to two
                                                ' decimals, upward for geometric or radius-head
                                                ' windows and downward otherwise, and stays 0 if the
                                                ' helper fails.
                                                If CSSharedFunctions.CreatePartGeoBOM_CreatePart("Temp", "Temp", "Temp", "Temp", 0, TempCompSettings, TempWindow1, TempBomObject, tempcompseg, TempCompsegment, bomInst) = True Then

                                                    If IsGeoDHWindow Or IsRadiusHead Then
                                                        cjb = SharedLibrary.MathHelpers.Round(GetInstructionValues_Numeric(TempBomObject.Parts.Item(TempBomObject.Parts.Count - 1).Instructions("Cut Length")), 2, TormeVex.GeneralMath.RoundDirection.Up)
                                                    Else
                                                        cjb = SharedLibrary.MathHelpers.Round(GetInstructionValues_Numeric(TempBomObject.Parts.Item(TempBomObject.Parts.Count - 1).Instructions("Cut Length")), 2, TormeVex.GeneralMath.RoundDirection.Down)
                                                    End If

                                                End If

                                                ' The empty branch keeps the measured length. A
                                                ' lower sash has it replaced by half the window
                                                ' height plus 2, rounded up to two decimals, on a
                                                ' Reverse split, or on a Custom split under 50 for a
                                                ' window that is neither radius-head nor geometric.
                                                ' For example, a 60 high window gives 32.
                                                If SashSplitDim IsNot Nothing AndAlso SashSplitDim.CurrentAnswer IsNot Nothing Then
                                                    If Not SashSplitDim.CurrentAnswer.BackendName.Contains("Reverse") AndAlso Not ((SashSplitDim.CurrentAnswer.BackendName.Contains("Custom") AndAlso CustomSashSplit IsNot Nothing AndAlso CustomSashSplit.Value < 50) And Not (IsRadiusHead Or IsGeoDHWindow)) Then
                                                    ElseIf TempWindow1.SubUnitName = "Lower Glass" Then
                                                        cjb = SourceWindow.Height / 2 + 2
                                                        cjb = SharedLibrary.MathHelpers.Round(cjb, 2, TormeVex.GeneralMath.RoundDirection.Up)
                                                    End If
                                                End If


                                                ' Counted before the lookup, so custom and table
                                                ' balances alike add one pivot pin clutch each.
                                                partQty = partQty + 1

                                                Dim BalanceCallout As String = ""
                                                Dim TableName As String = ""
                                                Dim GroupID As String = ""

                                                ' Group 444 with table "726 Series" lists Sterling
                                                ' balances, with the jamb length in Attr2 and the
                                                ' carried weight in Attr3, as in the Traditional
                                                ' table.
                                                GroupID = "444"
                                                TableName = "726 Series"

                                                Dim attr4 As Single = 0
                                                Dim oRow As DataRow

                                                If GroupID = "" Or GroupID = Nothing Then Exit Sub
                                                Dim SelQuery As String = "SELECT AttrValue, Attr2, Attr3 FROM Attributes WHERE GroupID = " & GroupID & " AND Attr1 = '" & TableName & "'"
                                                Dim datatab As DataTable = Nothing
                                                FillAttributeDataset(SelQuery, datatab)

                                                Dim attr1val As Single = 0
                                                Dim RowCallout As String = ""
                                                Dim attr2Value As Single = 0
                                                Dim attr3 As Single = 0
                                                Dim attr5 As Single = 0

                                                ' For each row the inner loop reads only the first
                                                ' glass of the window, because of the Exit For. A
                                                ' lower sash on a Cottage or "Custom" split averages
                                                ' the first two glass heights instead.
                                                For Each oRow In datatab.Rows
                                                    If oRow IsNot Nothing Then
                                                        Dim customWidth As Single = 0
                                                        Dim customHeight As Single = 0
                                                        Dim GlHt As Single = 0
                                                        For Each GlObj As ParadigmPlus.Glass In SourceWindow.Glass
                                                            customWidth = SharedLibrary.MathHelpers.Round(GlObj.Width, 2, TormeVex.GeneralMath.RoundDirection.Up)
                                                            customHeight = SharedLibrary.MathHelpers.Round(GlObj.Height, 2, TormeVex.GeneralMath.RoundDirection.Up)
                                                            GlHt = SharedLibrary.MathHelpers.Round(GlObj.Height, 2, TormeVex.GeneralMath.RoundDirection.Down)
                                                            If SashSplitDim.CurrentAnswer.BackendName.Contains("Cottage") Or SashSplitDim.CurrentAnswer.BackendName = "Custom" Then
                                                                If TempWindow1.SubUnitName = "Lower Glass" Then
                                                                    Dim LSHT1 As Single = SourceWindow.Glass.Item(0).Height 'LeftSideLowerSash Height
                                                                    Dim LSHT2 As Single = SourceWindow.Glass.Item(1).Height '2nd Sash Ht
                                                                    customHeight = SharedLibrary.MathHelpers.Round((LSHT1 + LSHT2) / 2, 2, TormeVex.GeneralMath.RoundDirection.Up)
                                                                End If
                                                            End If
                                                            Exit For
                                                        Next

                                                        ' A zero weight skips every row, so no callout is
                                                        ' found. Because attr5 also stays 0, the two-balance
                                                        ' retry is skipped too and the custom part gets a
                                                        ' "TBD" weight.
                                                        If TempCalculatedWeight > 0 Then
                                                            RowCallout = CStr(oRow.Item("AttrValue"))
                                                            Dim shValue As Single = customWidth
                                                            Dim hvValue As Single = 0
                                                            If TempWindow1.SubUnitName = "Upper Glass" Then

                                                                hvValue = GlHt
                                                            Else
                                                                hvValue = customHeight
                                                            End If
                                                            If Single.TryParse(CStr(oRow.Item("Attr2")), attr2Value) And Single.TryParse(CStr(oRow.Item("Attr3")), attr3) Then
                                                                ' Same smallest-fitting-capacity rule as the
                                                                ' Traditional search, keyed on cjb. Rows of the
                                                                ' right length that are too light, seen before any
                                                                ' callout is chosen, leave their capacity in attr5;
                                                                ' after several such rows it holds the last one
                                                                ' read.
                                                                If attr2Value = cjb AndAlso TempCalculatedWeight <= attr3 AndAlso (attr3 < attr4 Or BalanceCallout = "") Then
                                                                    attr4 = attr3
                                                                    BalanceCallout = RowCallout
                                                                ElseIf attr2Value = cjb AndAlso BalanceCallout = "" Then
                                                                    attr5 = attr3
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                Next

                                                Dim PartQuan As Integer = 1

                                                ' When no single balance fits and the weight exceeds
                                                ' the recorded capacity, the search is repeated with
                                                ' half the weight rounded up to one decimal, and a
                                                ' match means two balances. For example, a 42 weight
                                                ' with only 30-capacity rows retries at 21 and takes
                                                ' the smallest row rated for at least 21.
                                                If BalanceCallout = "" AndAlso TempCalculatedWeight > attr5 Then


                                                    Dim TopSashWt_down As Single = SharedLibrary.MathHelpers.Round(TempCalculatedWeight / 2, 1, TormeVex.GeneralMath.RoundDirection.Up)

                                                    For Each oRow In datatab.Rows
                                                        If oRow IsNot Nothing Then
                                                            RowCallout = CStr(oRow.Item("AttrValue"))

                                                            If Single.TryParse(CStr(oRow.Item("Attr2")), attr2Value) And Single.TryParse(CStr(oRow.Item("Attr3")), attr3) Then
                                                                ' attr4 is still 0 here, since it only changes when
                                                                ' a callout is chosen, so the first row that fits is
                                                                ' taken and later rows must have a smaller capacity
                                                                ' to replace it.
                                                                If attr2Value = cjb AndAlso TopSashWt_down <= attr3 AndAlso (attr3 < attr4 Or BalanceCallout = "") Then
                                                                    attr4 = attr3
                                                                    BalanceCallout = RowCallout
                                                                    PartQuan = 2
                                                                End If
                                                            End If
                                                        End If
                                                    Next
                                                End If

                                                Dim partString As String = BalanceCallout
                                                If partString <> "" Then

                                                    '------Balance Calcout Dividing by Upper and Lower Glass
                                                    Dim rightSideBalance_copies As String = ""
                                                    Dim rightSideBalance As String = ""
                                                    Dim colorSKU As String = ""
                                                    PartDescrip = ""

                                                    ' The upper sash description is the callout followed
                                                    ' by a side label, for example "<callout>, Balance
                                                    ' Top Sash LH". With two balances, a second "Top
                                                    ' Sash Balance Callout 2" instruction repeats the
                                                    ' same callout on the list and on the Unit assembly.
                                                    If TempWindow1.SubUnitName = "Upper Glass" Then
                                                        PurchaseDesc = partString

                                                        If TempOrientation = "LeftSide" Then
                                                            PurchaseDesc = PurchaseDesc + ", Balance Top Sash LH"
                                                        ElseIf TempOrientation = "RightSide" Then
                                                            PurchaseDesc = PurchaseDesc + ", Balance Top Sash RH"
                                                        End If


                                                        rightSideBalance = partString

                                                        If PartQuan = 2 Then
                                                            MultlevelBomIns.Add(New MultilevelBomInstruction("Top Sash Balance Callout", rightSideBalance)) : AddNewAssemblyInstruction(oUnitMLB, "Top Sash Balance Callout", rightSideBalance)
                                                            MultlevelBomIns.Add(New MultilevelBomInstruction("Top Sash Balance Callout 2", rightSideBalance)) : AddNewAssemblyInstruction(oUnitMLB, "Top Sash Balance Callout 2", rightSideBalance)
                                                        Else
                                                            MultlevelBomIns.Add(New MultilevelBomInstruction("Top Sash Balance Callout", rightSideBalance)) : AddNewAssemblyInstruction(oUnitMLB, "Top Sash Balance Callout", rightSideBalance)
                                                        End If

                                                        attr2 = rightSideBalance
                                                        ' Group 397 maps a Sterling callout to its part code
                                                        ' by matching Attr2 against the callout, with no
                                                        ' color filter. The last matching row wins, and
                                                        ' PartDescrip stays empty when none match.
                                                        GroupID = "397"
                                                        TableName = "726 Series"
                                                        SelQuery = "SELECT AttrValue, Attr2, Attr3 FROM Attributes WHERE GroupID = " & GroupID & " AND Attr1 = '" & TableName & "'"
                                                        FillAttributeDataset(SelQuery, datatab)

                                                        For Each oRow In datatab.Rows
                                                            If oRow IsNot Nothing Then
                                                                attr2 = CStr(oRow.Item("Attr2"))
                                                                Dim Val1 As String = CStr(oRow.Item("AttrValue"))
                                                                If TempWindow1.SubUnitName = "Upper Glass" AndAlso attr2 = partString Then
                                                                    PartDescrip = Val1
                                                                End If
                                                            End If
                                                        Next

                                                        MultlevelBomIns.Add(New MultilevelBomInstruction("Component Part Name", PurchaseDesc))
                                                        ' The quantity is the number of balances from the
                                                        ' search: 1 normally, 2 when the half-weight retry
                                                        ' found the part.
                                                        CreatePartByLookup(LocalBom, "Hardware", "BBL", PartDescrip, PurchaseDesc, PartQuan, "", "Balance", SequenceCode, MultlevelBomIns, Nothing)

                                                    ElseIf TempWindow1.SubUnitName = "Lower Glass" Then

                                                        ' Mirrors the upper sash branch with bottom sash
                                                        ' labels and callout instruction names. The part
                                                        ' code again comes from group 397 matched on the
                                                        ' callout.
                                                        PurchaseDesc = partString

                                                        If TempOrientation = "LeftSide" Then
                                                            PurchaseDesc = PurchaseDesc + ", Balance Bottom Sash LH"
                                                        ElseIf TempOrientation = "RightSide" Then
                                                            PurchaseDesc = PurchaseDesc + ", Balance Bottom Sash RH"
                                                        End If


                                                        rightSideBalance_copies = partString

                                                        If PartQuan = 2 Then
                                                            MultlevelBomIns.Add(New MultilevelBomInstruction("Bottom Sash Balance Callout", rightSideBalance_copies)) : AddNewAssemblyInstruction(oUnitMLB, "Bottom Sash Balance Callout", rightSideBalance_copies)
                                                            MultlevelBomIns.Add(New MultilevelBomInstruction("Bottom Sash Balance Callout 2", rightSideBalance_copies)) : AddNewAssemblyInstruction(oUnitMLB, "Bottom Sash Balance Callout 2", rightSideBalance_copies)
                                                        Else
                                                            MultlevelBomIns.Add(New MultilevelBomInstruction("Bottom Sash Balance Callout", rightSideBalance_copies)) : AddNewAssemblyInstruction(oUnitMLB, "Bottom Sash Balance Callout", rightSideBalance_copies)
                                                        End If


                                                        attr2 = rightSideBalance_copies
                                                        GroupID = "397"
                                                        TableName = "726 Series"
                                                        SelQuery = "SELECT AttrValue, Attr2, Attr3 FROM Attributes WHERE GroupID = " & GroupID & " AND Attr1 = '" & TableName & "'"
                                                        FillAttributeDataset(SelQuery, datatab)

                                                        For Each oRow In datatab.Rows
                                                            If oRow IsNot Nothing Then
                                                                attr2 = CStr(oRow.Item("Attr2"))
                                                                Dim Val1 As String = CStr(oRow.Item("AttrValue"))
                                                                If TempWindow1.SubUnitName = "Lower Glass" AndAlso attr2 = rightSideBalance_copies Then
                                                                    PartDescrip = Val1

                                                                End If
                                                            End If
                                                        Next
                                                        MultlevelBomIns.Add(New MultilevelBomInstruction("Component Part Name", PurchaseDesc))
                                                        CreatePartByLookup(LocalBom, "Hardware", "BBL", PartDescrip, PurchaseDesc, PartQuan, "", "Balance", SequenceCode, MultlevelBomIns, Nothing)
                                                    End If

                                                Else

                                                    ' Reached when neither search found a row, including
                                                    ' the zero-weight case. The callout becomes "Custom"
                                                    ' so the description below is always built.
                                                    If BalanceCallout = "" Then
                                                        BalanceCallout = "Custom"
                                                    End If

                                                    Dim UpperCustomWidth As Single = 0
                                                    Dim UpperCustomHeight As Single = 0


                                                    For Each GlObj As ParadigmPlus.Glass In SourceWindow.Glass

                                                        UpperCustomWidth = SharedLibrary.MathHelpers.Round(GlObj.Width, 2, TormeVex.GeneralMath.RoundDirection.Up)
                                                        UpperCustomHeight = SharedLibrary.MathHelpers.Round(GlObj.Height, 2, TormeVex.GeneralMath.RoundDirection.Up)
                                                    Next
                                                    If BalanceCallout = "Custom" Then
                                                        ' The description carries the jamb length and
                                                        ' weight, for example a cjb of 32.5 and a weight of
                                                        ' 21 give Custom Balance, (32.5" HT, 21 LBS). A zero
                                                        ' weight is written as "TBD ".
                                                        PurchaseDesc = "Custom Balance, ("

                                                        PurchaseDesc = PurchaseDesc & CStr(cjb) & Chr(34) & " HT, "

                                                        If TempCalculatedWeight = 0 Then
                                                            PurchaseDesc = PurchaseDesc & "TBD "
                                                        Else
                                                            PurchaseDesc = PurchaseDesc & CStr(TempCalculatedWeight)
                                                        End If
                                                        PurchaseDesc = PurchaseDesc + " LBS)"

                                                    End If

                                                    ' As in the Traditional path, the custom balance
                                                    ' uses the generic "Hardware - Balances" code with
                                                    ' quantity 1. The newest part on the Balance node is
                                                    ' flagged as special order.
                                                    bomInst.Add(New MultilevelBomInstruction("PurchaseDescription", CStr(PurchaseDesc)))
                                                    CreatePartByLookup(LocalBom, "Hardware", "BBL", "Hardware - Balances", PurchaseDesc, 1, "", "Balance", SequenceCode, bomInst, Nothing)
                                                    Dim bp As MultilevelBomPart = LocalBom.Parts.Item(LocalBom.Parts.Count - 1)
                                                    If bp IsNot Nothing Then
                                                        bp.SpecialOrder = True
                                                    End If
                                                End If

                                        End Select

                                    End If
                                Next
                            End If

                        End If
                    Next

                    ' In this branch the model is always Sterling, so any unit named "Single Hung"
                    ' adds 2 more pivot pin clutches on top of one per side balance.
                    If UnitProdName = "Single Hung" And slidertype.Contains("Sterling") Then
                        Dim singHung_cnt As Integer = 2
                        partQty = singHung_cnt + partQty
                    End If
                    'Add the Pivot Pin Clip
                    PurchaseDesc = "Pivot Pin Clutch"
                    MultlevelBomIns.Add(New MultilevelBomInstruction("Component Part Name", "Pivot Pin Clutch"))
                    ' One pivot pin clutch line goes on the Jambliner with the accumulated
                    ' quantity. It is added even when partQty is 0, for example when every
                    ' sub-unit was skipped.
                    CreatePartByLookup(oMlb1, "Hardware", "BBL", "5139780", PurchaseDesc, partQty, "", "Clutch", SequenceCode, MultlevelBomIns, Nothing)

                End If
            End If


        Next
    End Sub
#End Region

#End Region


End Class
