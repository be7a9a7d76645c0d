' Adds Class 5 balance hardware to every group named "Jambliner" in a window's multilevel BOM when
' the balance kit question is "Yes" or the window is a pocket window, unless the sub unit type
' contains "w/o Balances". For each glass sub-unit it takes a padded sash weight and walks the
' left and right frame segments that the unit type allows. For each such segment it builds a
' throwaway geometry part to get a balance cut length from per-shape offsets. It then picks the
' catalog balance in attribute group 375 with that length and the smallest capacity that still
' covers the weight, or falls back to a custom description. Each balance part goes into a new
' "Balance" child BOM and also posts callouts on the finished unit BOM, after which clutches and
' screws are added in quantities that count the balance sides created. The instruction lists
' oInstr and oAsmInstr are shared by all of this within one jambliner group and are only ever
' appended to.
Imports System.Data
Imports System.Drawing
Imports System.Math
Imports ZALDETIA.Compatibility.VBSpecific
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.VSACheckRoutines
Imports WeltaRia.VSAGlassRoutines
Imports ZALDETIA.Services
Imports ZALDETIA.SharedLibrary
Imports WeltaRia.PKLibrary.SharedLibrary.CalcComLengthHelpers
Imports WeltaRia.PKLibrary.SharedLibrary.GlazingHelpers
Imports WeltaRia.PKLibrary.SharedLibrary.MathHelpers

Partial Public Class BillOfMaterials_Hardware_Misc
    Inherits VSAPKLibrary

#Region "Hardware: Class 5 Balances"

    ''' <summary>
    ''' SourceWindow supplies dimensions, question answers, glass sub-units and its own "Unit" BOM
    ''' for callouts; oMLB is scanned for "Jambliner" groups and also indexed for "Accessory Pack",
    ''' which receives extra clutches and screws in one model and shape case.
    ''' </summary>
    Private Sub Hardware_Class5Balances(ByVal SourceWindow As WeltaRia.Window, ByVal oMLB As MultilevelBom)
        ' The same sequence code is passed to every CreatePartByLookup call below, so all parts
        ' created here share it.
        Dim sSeq As String = CustomString("ReturnProductSequenceCodeFrame", SourceWindow.ParentCommon, SourceWindow)
        ' Product name is compared with "Single Hung" at the end to decide the extra clutch and
        ' screw quantities.
        Dim sWindowName As String = CustomString("ReturnWindowProductName", Nothing, SourceWindow)
        Dim bIsPocket As Boolean = CC_IsPocketWindow(SourceWindow)
        Dim bIsSingleHung As Boolean = CC_IsSingleHung(SourceWindow)
        Dim bIsSingleHungBay As Boolean = CC_IsSingleHungBay(SourceWindow)
        ' Finished unit BOM; AddNewAssemblyInstruction writes the top and bottom balance callouts
        ' here, so they sit on the unit as well as on each balance part.
        Dim oFinishedWindow As MultilevelBom = SourceWindow.MultiLevelBOM("Unit")
        ' Used only as the target for the two extra clutches and screws when the model and shape
        ' conditions near the end send them to the accessory pack.
        Dim oLineKitBOMGroup As MultilevelBom = oMLB("Accessory Pack")
        Dim topSashWeight As Single = 0
        Dim bottomSashWeight As Single = 0
        Dim dropHeight As Single = 0

        ' Drop height drives the radius-in-square-out and octagon-square length brackets below; a
        ' visible "Drop" dimension wins, otherwise the drop is derived from the frame.
        If SourceWindow.Dimensions("Drop") IsNot Nothing AndAlso SourceWindow.Dimensions("Drop").Visible = True Then
            dropHeight = SourceWindow.Dimensions("Drop").Value
        Else
            Dim shortSide As Single = 0
            Dim Height As Single = SourceWindow.Height
            If SourceWindow.Dimensions("Frame Short Side") IsNot Nothing Then shortSide = SourceWindow.Dimensions("Frame Short Side").Value

            ' Derived drop is overall height minus the short frame side, e.g. height 60 and short
            ' side 36 give 24; with no "Frame Short Side" dimension the short side stays 0 and the
            ' drop equals the full height.
            dropHeight = Height - shortSide
        End If


        ' Every group named "Jambliner" is processed on its own: each gets its own "Balance" child
        ' BOM, its own instruction lists and its own clutch and screw counts.
        For Each oBOMGroup As MultilevelBom In oMLB
            If oBOMGroup.Name = "Jambliner" Then
                Dim blanceKitValue As String
                Dim subUnitType As String
                Dim sSource As String
                Dim sSubSource As String
                ' oInstr collects component part names for the temporary geometry parts and the
                ' clutch line, oAsmInstr the purchase details for each balance and later the
                ' screw; neither is cleared within this group, so each later call receives
                ' everything added before it.
                Dim oInstr As New MultilevelBomInstructionList
                Dim oAsmInstr As New MultilevelBomInstructionList
                ' Model answer, compared at the end to decide the extra clutches and screws and
                ' where they go.
                Dim sAnswer As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
                Dim sSeries As String = SourceWindow.SeriesName
                Dim sGroup As String = "Hardware-Accessories"
                Dim sItem As String = "Class 5 Balance"
                Dim sComments As String = ""
                Dim sHardwareKit As String = ""
                ' Unit Type chooses which sides get balances (left only, right only, or both when
                ' empty or containing "All"); Sub Unit Type can veto balances entirely.
                subUnitType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
                sSubSource = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
                blanceKitValue = GetQuestionCurrentBackEndValue(SourceWindow, sGroup, sItem, True, "")

                ' When this test fails nothing at all is added to the group, not even clutches or
                ' screws.
                If (blanceKitValue = "Yes" Or bIsPocket) And Not sSubSource.Contains("w/o Balances") Then
                    ' One "Balance" child per jambliner group holds the sash weight instructions
                    ' and every balance part created in the loops below.
                    Dim newBOM As MultilevelBom = New MultilevelBom("Balance")
                    newBOM.Description = "Balance"
                    oBOMGroup.Add(newBOM)
                    Dim sName As String = ""
                    Dim dAmount As Single = 0
                    ' iLineKitQty and iQTY each grow by one per qualifying side segment, not per
                    ' catalog part, and become the clutch and screw quantities after the loops.
                    Dim iLineKitQty As Integer = 0
                    Dim iQTY As Integer = 0
                    ' Each glass sub-unit is treated as one sash; only "Upper Glass" and "Lower
                    ' Glass" get a weight and a part name, while other names still pass through
                    ' the segment loop with weight 0.
                    For Each oGlass As WeltaRia.Window In FindSubUnits(SourceWindow, "Glass")
                        ' Holds the weight for whichever sash the current glass is, top or bottom;
                        ' this is the value matched against catalog capacities and printed in
                        ' custom descriptions.
                        Dim topBalanceWeight As Single = 0
                        If oGlass.SubUnitName = "Upper Glass" Then
                            ' Sash weight is raised by 5 percent before rounding to one decimal,
                            ' e.g. a returned 20 becomes 21; the rounded value is also written as
                            ' a weight instruction on the Balance BOM.
                            topBalanceWeight = Round(CustomValue("CalculateTopSashWeight", Nothing, SourceWindow) * 1.05, 1, GeneralMath.RoundDirection.truncate_if_decimal_LE_Fuzz)

                            newBOM.Instructions.Add(New MultilevelBomInstruction("Top Sash Weight", CStr(topBalanceWeight)))
                        ElseIf oGlass.SubUnitName = "Lower Glass" Then
                            topBalanceWeight = Round(CustomValue("CalculateBottomSashWeight", Nothing, SourceWindow) * 1.05, 1, GeneralMath.RoundDirection.truncate_if_decimal_LE_Fuzz)
                            newBOM.Instructions.Add(New MultilevelBomInstruction("Bottom Sash Weight", CStr(topBalanceWeight)))
                        End If
                        ' Component segments come from the first glass entry of the sub-unit; they
                        ' supply the side orientations and comp lengths used to pick offsets and
                        ' to build the temporary part.
                        Dim oSegs As CompSegment() = GetCompSegments(oGlass.glass(0).GlassSegments, oGlass.WindowType, oGlass.Facing)
                        Dim cSettings As New CompSettings

                        Dim bIsRISO As Boolean = CC_IsRadiusInSquareOut(SourceWindow)
                        ' For a radius-in-square-out window the upper sash is measured as a
                        ' parametric shape with the glass's start point, width and height, wrapped
                        ' in a throwaway window, so its side segments come from that outline
                        ' rather than from the glass segments.
                        If bIsRISO And oGlass.SubUnitName = "Upper Glass" Then


                            Dim gSquare As New GeneralShapeParametric
                            Dim rWindow As New WeltaRia.Window
                            gSquare.Shape = ExtendedShapes.GeneralShapeParametric
                            gSquare.StartX = oGlass.StartX
                            gSquare.StartY = oGlass.StartY
                            gSquare.Width = oGlass.Width
                            gSquare.Height = oGlass.Height
                            gSquare.GenerateComponentsFromShape()
                            rWindow.ADP = gSquare
                            oSegs = GetConfigurationsCompSegs(New WindowList(New WeltaRia.Window() {rWindow}), True, True, False)
                        End If

                        ' When no segments come back this sash adds no balances, although its
                        ' weight instruction has already been written.
                        If Not oSegs Is Nothing Then
                            For Each oSeg As CompSegment In oSegs
                                ' Orientation is compared by its string name so it can be tested
                                ' against the unit type filter below.
                                Dim enumCopy As String = oSeg.Orientation.ToString
                                Dim dCutLength As Single = 0
                                Dim dFSMW As Single = 0
                                Dim LOOP_threshold As Single = 1.9297
                                Dim addtLengthIfDropGRNorm As Single = 0
                                ' Side filter: "Left w/ Balances" keeps only LeftSide, "Right w/
                                ' Balances" only RightSide, and an empty or "All" unit type keeps
                                ' both; any orientation other than LeftSide and RightSide is
                                ' always skipped.
                                If (subUnitType = "Left w/ Balances" And enumCopy = "LeftSide") Or _
                                   (subUnitType = "Right w/ Balances" And enumCopy = "RightSide") Or _
                                   ((subUnitType = "" Or subUnitType.Contains("All")) And _
                                   (enumCopy = "LeftSide" Or enumCopy = "RightSide")) Then

                                    ' Per-shape offsets: dFSMW is -3.15625 for the upper sash and
                                    ' 2.5 for the lower in every shape, while
                                    ' addtLengthIfDropGRNorm varies by shape, by sash and, for two
                                    ' shapes, by drop height.
                                    Select Case enumCopy
                                        Case "LeftSide", "RightSide"
                                            dCutLength = 0
                                            ' Rectangle and circle-square windows use identical
                                            ' values; the final Else branch differs from them only
                                            ' by giving the upper sash 1.15625 instead of 0.
                                            If SourceWindow.Shape = WeltaRia.WindowTypes.Rectangle_Window Then
                                                Select Case oGlass.SubUnitName
                                                    Case "Upper Glass"
                                                        dFSMW = -3.15625
                                                        addtLengthIfDropGRNorm = 0
                                                    Case "Lower Glass"
                                                        dFSMW = 2.5
                                                        addtLengthIfDropGRNorm = 2.5
                                                End Select
                                            ElseIf SourceWindow.Shape = WeltaRia.WindowTypes.CircleSquare_Window Then
                                                Select Case oGlass.SubUnitName
                                                    Case "Upper Glass"
                                                        dFSMW = -3.15625
                                                        addtLengthIfDropGRNorm = 0
                                                    Case "Lower Glass"
                                                        dFSMW = 2.5
                                                        addtLengthIfDropGRNorm = 2.5
                                                End Select
                                            ElseIf SourceWindow.Shape = WeltaRia.WindowTypes.RadiusInSquareOut_Window Then
                                                ' Radius-in-square-out upper sash gets a fixed
                                                ' 1.15625; the lower sash compares its side with the
                                                ' opposite side to choose between a drop bracket and
                                                ' 2.5.
                                                Select Case oGlass.SubUnitName
                                                    Case "Upper Glass"
                                                        dFSMW = -3.15625
                                                        addtLengthIfDropGRNorm = 1.15625
                                                    Case "Lower Glass"
                                                        dFSMW = 2.5
                                                        Dim dropSquareOut As Single
                                                        Dim dL As Single = 0
                                                        ' dL becomes the comp length of the first segment on
                                                        ' the opposite side; if there is none it stays 0, so
                                                        ' this side can never be the shorter one and takes
                                                        ' 2.5.
                                                        If oSeg.Orientation = Orientation.LeftSide Then
                                                            For Each oSeg1 As CompSegment In oSegs
                                                                If oSeg1.Orientation = Orientation.RightSide Then
                                                                    dL = oSeg1.CompLength
                                                                    Exit For
                                                                End If
                                                            Next
                                                        ElseIf oSeg.Orientation = Orientation.RightSide Then
                                                            For Each oSeg2 As CompSegment In oSegs
                                                                If oSeg2.Orientation = Orientation.LeftSide Then
                                                                    dL = oSeg2.CompLength
                                                                    Exit For
                                                                End If
                                                            Next
                                                        End If
                                                        ' Only the shorter side of the pair uses the drop
                                                        ' bracket, e.g. left 40 and right 52 with drop 24:
                                                        ' left gets 8.5 and right gets 2.5; equal lengths
                                                        ' give 2.5 to both.
                                                        If enumCopy = "LeftSide" Then
                                                            If oSeg.CompLength < dL Then
                                                                dropSquareOut = dropHeight
                                                                ' Select Case True takes the first true case: a drop
                                                                ' of 5 or less gives 6, up to 10 gives 7, and
                                                                ' anything above gives 8.5.
                                                                Select Case True
                                                                    Case dropSquareOut <= 5
                                                                        addtLengthIfDropGRNorm = 6
                                                                    Case dropSquareOut <= 10
                                                                        addtLengthIfDropGRNorm = 7
                                                                    Case dropSquareOut <= 25
                                                                        addtLengthIfDropGRNorm = 8.5
                                                                    Case Else
                                                                        addtLengthIfDropGRNorm = 8.5
                                                                End Select
                                                                dL = addtLengthIfDropGRNorm
                                                            Else
                                                                addtLengthIfDropGRNorm = 2.5
                                                            End If
                                                        ElseIf enumCopy = "RightSide" Then
                                                            ' Mirror of the left-side test, with the comparison
                                                            ' written the other way round.
                                                            If dL > oSeg.CompLength Then
                                                                dropSquareOut = dropHeight
                                                                Select Case True
                                                                    Case dropSquareOut <= 5
                                                                        addtLengthIfDropGRNorm = 6
                                                                    Case dropSquareOut <= 10
                                                                        addtLengthIfDropGRNorm = 7
                                                                    Case dropSquareOut <= 25
                                                                        addtLengthIfDropGRNorm = 8.5
                                                                    Case Else
                                                                        addtLengthIfDropGRNorm = 8.5
                                                                End Select
                                                                dL = addtLengthIfDropGRNorm
                                                            Else
                                                                addtLengthIfDropGRNorm = 2.5
                                                            End If
                                                        End If
                                                End Select
                                            ElseIf SourceWindow.Shape = WeltaRia.WindowTypes.OctagonSquare_Window Then
                                                Select Case oGlass.SubUnitName
                                                    Case "Upper Glass"
                                                        dFSMW = -3.15625
                                                        ' Brackets are tested top-down, so a drop of 12
                                                        ' matches "<= 13" and gets 1.5, and any drop above
                                                        ' 14 gets 1.4.
                                                        Select Case dropHeight
                                                            Case Is <= 10
                                                                addtLengthIfDropGRNorm = 1.15625
                                                            Case Is <= 13
                                                                addtLengthIfDropGRNorm = 1.5
                                                            Case Is <= 14
                                                                addtLengthIfDropGRNorm = 1.25
                                                            Case Is <= 15
                                                                addtLengthIfDropGRNorm = 1.4
                                                            Case Else
                                                                addtLengthIfDropGRNorm = 1.4
                                                        End Select
                                                    Case "Lower Glass"
                                                        dFSMW = 2.5
                                                        ' Lower sash allowance falls by one per two units of
                                                        ' drop, e.g. a drop of 6 matches "<= 7" and gives
                                                        ' -0.5; a drop of 1 or less gives 2.5 and drops
                                                        ' above 13 stay at -4.5.
                                                        Select Case dropHeight
                                                            Case Is <= 1
                                                                addtLengthIfDropGRNorm = 2.5
                                                            Case Is <= 3
                                                                addtLengthIfDropGRNorm = 1.5
                                                            Case Is <= 5
                                                                addtLengthIfDropGRNorm = 0.5
                                                            Case Is <= 7
                                                                addtLengthIfDropGRNorm = -0.5
                                                            Case Is <= 9
                                                                addtLengthIfDropGRNorm = -1.5
                                                            Case Is <= 11
                                                                addtLengthIfDropGRNorm = -2.5
                                                            Case Is <= 13
                                                                addtLengthIfDropGRNorm = -3.5
                                                            Case Is <= 17
                                                                addtLengthIfDropGRNorm = -4.5
                                                            Case Else
                                                                addtLengthIfDropGRNorm = -4.5
                                                        End Select

                                                End Select
                                            Else
                                                ' Any other window shape uses an upper allowance of
                                                ' 1.15625 and a lower allowance of 2.5.
                                                Select Case oGlass.SubUnitName
                                                    Case "Upper Glass"
                                                        dFSMW = -3.15625
                                                        addtLengthIfDropGRNorm = 1.15625
                                                    Case "Lower Glass"
                                                        dFSMW = 2.5
                                                        addtLengthIfDropGRNorm = 2.5
                                                End Select
                                            End If
                                    End Select

                                    ' Scratch BOM that only receives the temporary geometry part;
                                    ' it is never attached to oMLB, so only the cut length read
                                    ' from it survives.
                                    Dim balanceBOM As New MultilevelBom("Temp Asssembly")
                                    ' Only the offsets matter here: dFSMW, LOOP_threshold (passed
                                    ' in two positions) and the shape allowance go into cSettings,
                                    ' which is created once per glass and filled again for each
                                    ' segment.
                                    CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, dFSMW, LOOP_threshold, addtLengthIfDropGRNorm, LOOP_threshold, "", "", "", "", "", "", "", "", "", "", "", "", "", "", cSettings)

                                    ' The part is built for this single segment with the full
                                    ' segment list as context; when creation returns False,
                                    ' dCutLength stays 0 and then only matches catalog rows whose
                                    ' length is 0.
                                    If CreatePartGeoBOM_CreatePart("Temp", "Temp", "Temp", "Temp", 0, cSettings, oGlass, balanceBOM, oSegs, oSeg, oInstr) Then

                                        ' Cut length is read from the "Cut Length" instruction of
                                        ' the last part in the scratch BOM and rounded to one
                                        ' decimal so it can be compared with catalog lengths.
                                        dCutLength = Round(GetInstructionValues_Numeric(balanceBOM.Parts(balanceBOM.Parts.Count - 1).Instructions("Cut Length")), 1, GeneralMath.RoundDirection.truncate_if_decimal_LE_Fuzz)

                                    End If
                                    Dim oSashSplit As WeltaRia.Dimension = SourceWindow.Dimensions("Sash Split")
                                    Dim oSSPlit As WeltaRia.Dimension = SourceWindow.Dimensions("Custom Sash Split")
                                    ' A reverse sash split, or a custom split whose "Custom Sash
                                    ' Split" value is under 50, overrides the computed lower sash
                                    ' length.
                                    If Not oSashSplit Is Nothing AndAlso Not oSashSplit.CurrentAnswer Is Nothing Then
                                        If oSashSplit.CurrentAnswer.BackendName.Contains("Reverse") OrElse (oSashSplit.CurrentAnswer.BackendName.Contains("Custom") AndAlso oSSPlit IsNot Nothing AndAlso oSSPlit.Value < 50) Then
                                            If oGlass.SubUnitName = "Lower Glass" Then
                                                ' Lower sash override is half the window height plus
                                                ' 5, e.g. height 60 gives 35; the upper sash keeps
                                                ' its computed length.
                                                dCutLength = SourceWindow.Height / 2 + 5
                                                dCutLength = Round(dCutLength, 1, GeneralMath.RoundDirection.truncate_if_decimal_LE_Fuzz)
                                            End If
                                        End If
                                    End If
                                    ' Counted once per qualifying side, even when the chosen
                                    ' catalog entry splits into several parts below.
                                    iLineKitQty += 1

                                    iQTY += 1
                                    Dim sMN As String = ""
                                    Dim iGroupID_Bal_LK As String = "375"
                                    Dim sAttr_Bal_LK As String = "Class 5 Balance"
                                    Dim dAttr3_Bal_LK As Single = 0
                                    ' Catalog rows for attribute group 375 with Attr1 "Class 5
                                    ' Balance": AttrValue is the part callout, Attr2 a length and
                                    ' Attr3 a weight capacity.
                                    Dim src_Bal_LK As String = "SELECT AttrValue, Attr2, Attr3 FROM Attributes WHERE GroupID = " & iGroupID_Bal_LK & " AND Attr1 = '" & sAttr_Bal_LK & "'"
                                    Dim dt_Bal_LK As System.Data.DataTable = Nothing
                                    FillAttributeDataset(src_Bal_LK, dt_Bal_LK)

                                    ' With a weight of 0 no row can be chosen, so the balance
                                    ' falls through to "Custom" with a "TBD" weight.
                                    If topBalanceWeight > 0 Then
                                        For Each drBal_LK As DataRow In dt_Bal_LK.Rows
                                            If Not drBal_LK Is Nothing Then
                                                Dim sAttrVal_Bal_LK As String = drBal_LK.Item("AttrValue")
                                                Dim sAttr2_Bal_LK As Single = 0
                                                Dim dAttr3_Bal_LK_Temp As Single = 0
                                                ' Rows whose Attr2 or Attr3 do not parse as numbers
                                                ' are ignored.
                                                If Single.TryParse(drBal_LK.Item("Attr2"), sAttr2_Bal_LK) And Single.TryParse(drBal_LK.Item("Attr3"), dAttr3_Bal_LK_Temp) Then
                                                    ' A row qualifies only when its length equals the
                                                    ' rounded cut length and its capacity is at least
                                                    ' the sash weight; among those the smallest capacity
                                                    ' wins, e.g. cut 35 and weight 14 against capacities
                                                    ' 12, 16 and 20 picks the 16 row.
                                                    If sAttr2_Bal_LK = dCutLength Then
                                                        ' An empty sMN means no candidate yet, so the first
                                                        ' qualifying row is taken regardless of the starting
                                                        ' 0 in dAttr3_Bal_LK.
                                                        If topBalanceWeight <= dAttr3_Bal_LK_Temp AndAlso (dAttr3_Bal_LK_Temp < dAttr3_Bal_LK Or sMN = "") Then
                                                            dAttr3_Bal_LK = dAttr3_Bal_LK_Temp
                                                            sMN = sAttrVal_Bal_LK
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If

                                    ' No row with a matching length and enough capacity makes the
                                    ' balance a custom order.
                                    If sMN = "" Then
                                        sMN = "Custom"
                                    End If

                                    Dim dfs As Integer = 0
                                    Dim arB As String()
                                    ' A callout holding "/" names several parts, each created
                                    ' separately below; "Custom" gives a single element.
                                    arB = Split(sMN, "/")

                                    ' sName depends only on side and sash, so every part from the
                                    ' same split gets the same component name.
                                    For Each s_ As String In arB
                                        sName = ""
                                        If enumCopy = "LeftSide" And oGlass.SubUnitName = "Upper Glass" Then
                                            sName = "Balance Top Sash LH"
                                        ElseIf enumCopy = "RightSide" And oGlass.SubUnitName = "Upper Glass" Then
                                            sName = "Balance Top Sash RH"
                                        ElseIf enumCopy = "LeftSide" And oGlass.SubUnitName = "Lower Glass" Then
                                            sName = "Balance Bottom Sash LH"
                                        ElseIf enumCopy = "RightSide" And oGlass.SubUnitName = "Lower Glass" Then
                                            sName = "Balance Bottom Sash RH"
                                        End If

                                        ' Appended on every pass, so oInstr gains one "Component
                                        ' Part Name" for each part created.
                                        oInstr.Add(New MultilevelBomInstruction("Component Part Name", sName))

                                        Dim sPrice As String = CStr(0.0)
                                        Dim sNumericValue As Single
                                        Dim sStringValue As String
                                        Dim sAM_P As String = ""

                                        Dim iGroupID_Bal_Temp As String = "375"
                                        Dim sAttr_Bal_Temp As String = "Class 5 Balance"

                                        ' A second query on the same group reads fldDesc as the
                                        ' price for each AttrValue; it refills dt_Bal_LK, which
                                        ' the selection above no longer needs.
                                        src_Bal_LK = "SELECT fldDesc , AttrValue FROM Attributes WHERE GroupID = " & iGroupID_Bal_Temp & " AND Attr1 = '" & sAttr_Bal_Temp & "'"

                                        FillAttributeDataset(src_Bal_LK, dt_Bal_LK)

                                        ' Price stays 0 when no AttrValue equals this part, and
                                        ' the last matching row wins when several do.
                                        For Each drBal_LK As DataRow In dt_Bal_LK.Rows
                                            If Not drBal_LK Is Nothing Then
                                                sStringValue = drBal_LK.Item("AttrValue")
                                                sNumericValue = drBal_LK.Item("fldDesc")

                                                If sStringValue = s_ Then
                                                    sPrice = CStr(sNumericValue)
                                                End If
                                            End If
                                        Next
                                        sAM_P = s_
                                        ' Custom parts get a description carrying length and
                                        ' weight, e.g. cut 35 and weight 14 give: Custom, (35" HT,
                                        ' 14 LBS); a weight of 0 puts "TBD " in place of the
                                        ' number.
                                        If sMN = "Custom" Then
                                            sAM_P = "Custom, ("
                                            sAM_P &= dCutLength & """ HT, "

                                            If topBalanceWeight = 0 Then
                                                sAM_P &= "TBD "
                                            Else
                                                sAM_P &= topBalanceWeight
                                            End If
                                            sAM_P &= " LBS)"
                                        End If
                                        ' dfs counts parts within this split: the second part gets
                                        ' the "Callout 2" instruction, while the first and any
                                        ' later parts get the plain callout.
                                        dfs += 1
                                        If dfs = 2 Then
                                            If oGlass.SubUnitName = "Upper Glass" Then
                                                oAsmInstr.Add(New MultilevelBomInstruction("Top Sash Balance Callout 2", s_))
                                                ' Each callout goes both into oAsmInstr for the part
                                                ' and onto the finished unit BOM.
                                                AddNewAssemblyInstruction(oFinishedWindow, "Top Sash Balance Callout 2", s_)
                                            ElseIf oGlass.SubUnitName = "Lower Glass" Then
                                                oAsmInstr.Add(New MultilevelBomInstruction("Bottom Sash Balance Callout 2", s_))
                                                AddNewAssemblyInstruction(oFinishedWindow, "Bottom Sash Balance Callout 2", s_)
                                            End If

                                        Else
                                            If oGlass.SubUnitName = "Upper Glass" Then
                                                oAsmInstr.Add(New MultilevelBomInstruction("Top Sash Balance Callout", s_))
                                                AddNewAssemblyInstruction(oFinishedWindow, "Top Sash Balance Callout", s_)
                                            ElseIf oGlass.SubUnitName = "Lower Glass" Then
                                                oAsmInstr.Add(New MultilevelBomInstruction("Bottom Sash Balance Callout", s_))
                                                AddNewAssemblyInstruction(oFinishedWindow, "Bottom Sash Balance Callout", s_)
                                            End If

                                        End If

                                        ' Every description, catalog or custom, ends with the same
                                        ' colour and series text.
                                        sAM_P &= ", White, M 230 Series Class 5 "
                                        ' Price and Cost both carry the looked-up price and the
                                        ' lead time is fixed at 10; these entries are appended
                                        ' again for each part, so later parts also carry those of
                                        ' earlier ones.
                                        oAsmInstr.Add(New MultilevelBomInstruction("Vendor", "AmesburyTruth"))
                                        oAsmInstr.Add(New MultilevelBomInstruction("PurchaseDescription", sAM_P))
                                        oAsmInstr.Add(New MultilevelBomInstruction("Vendor Part", s_))
                                        oAsmInstr.Add(New MultilevelBomInstruction("Price", sPrice))
                                        oAsmInstr.Add(New MultilevelBomInstruction("Cost", sPrice))
                                        oAsmInstr.Add(New MultilevelBomInstruction("Purchased Leadtime", "10"))

                                        ' Each split part is created as a quantity-1 part in the
                                        ' Balance BOM, and the newest part in that BOM is then
                                        ' flagged as a special order.
                                        CreatePartByLookup(newBOM, "Hardware", "BBL5", "Balances-AmesburyTruth", sName, 1, "", "Balance", sSeq, oAsmInstr, Nothing)
                                        Dim oPart As MultilevelBomPart = newBOM.Parts(newBOM.Parts.Count - 1)
                                        If Not oPart Is Nothing Then
                                            oPart.SpecialOrder = True
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Next

                    ' Single-hung windows with one model value get two extra clutches and two
                    ' extra screws added to the counted quantities.
                    If sWindowName = "Single Hung" And sAnswer = "Sterling" Then
                        Dim iX As Integer = 2
                        iLineKitQty = iX + iLineKitQty

                    End If
                    sName = "Clutch Class 5 728C"
                    ' Component names for the clutch line are appended to oInstr, which still
                    ' holds every balance name added above.
                    oInstr.Add(New MultilevelBomInstruction("Component Part Name", "Balance Top Sash LH"))
                    oInstr.Add(New MultilevelBomInstruction("Component Part Name 2", "Clutch Class 5 728C"))

                    ' For single-hung windows with the other model value, two clutches go to the
                    ' accessory pack when the shape is neither rectangle nor circle-square, and to
                    ' the jambliner group otherwise; this is on top of the regular clutch line.
                    If sWindowName = "Single Hung" And sAnswer = "XL Sterling" And Not (SourceWindow.Shape = WeltaRia.WindowTypes.Rectangle_Window Or SourceWindow.Shape = WeltaRia.WindowTypes.CircleSquare_Window) Then
                        CreatePartByLookup(oLineKitBOMGroup, "Hardware", "BBL5", "5156700", sName, 2, "", "Clutch", sSeq, oInstr, Nothing)
                    ElseIf sWindowName = "Single Hung" And sAnswer = "XL Sterling" Then
                        CreatePartByLookup(oBOMGroup, "Hardware", "BBL5", "5156700", sName, 2, "", "Clutch", sSeq, oInstr, Nothing)
                    End If
                    ' The regular clutch line is always added with one clutch per counted balance
                    ' side, e.g. two sashes with both sides give 4.
                    CreatePartByLookup(oBOMGroup, "Hardware", "BBL5", "5156700", sName, iLineKitQty, "", "Clutch", sSeq, oInstr, Nothing)

                    If sWindowName = "Single Hung" And sAnswer = "Sterling" Then
                        Dim irTU As Integer = 2
                        iQTY = irTU + iQTY
                    End If
                    sSource = "BFS"
                    sName = "SCR 7X1-1/8 PFHSMS SS"

                    ' The screw line receives oAsmInstr, so it also carries every purchase
                    ' instruction and callout added for the balances.
                    oAsmInstr.Add(New MultilevelBomInstruction("Component Part Name", "SCR 7X1-1/8 PFHSMS SS"))
                    ' Same model and shape routing as the clutches, here for two extra screws.
                    If sWindowName = "Single Hung" And sAnswer = "XL Sterling" And Not (SourceWindow.Shape = WeltaRia.WindowTypes.Rectangle_Window Or SourceWindow.Shape = WeltaRia.WindowTypes.CircleSquare_Window) Then
                        CreatePartByLookup(oLineKitBOMGroup, "Fastener", sSource, "5099790", sName, 2, "", "Screw", sSeq, oAsmInstr, Nothing)
                    ElseIf sWindowName = "Single Hung" And sAnswer = "XL Sterling" Then
                        CreatePartByLookup(oBOMGroup, "Fastener", sSource, "5099790", sName, 2, "", "Screw", sSeq, oAsmInstr, Nothing)
                    End If
                    ' Screw quantity follows the same count as the clutches: one per balance side,
                    ' plus the model-based extra.
                    CreatePartByLookup(oBOMGroup, "Fastener", sSource, "5099790", sName, iQTY, "", "Screw", sSeq, oAsmInstr, Nothing)
                End If
            End If
        Next

    End Sub

#End Region


End Class
