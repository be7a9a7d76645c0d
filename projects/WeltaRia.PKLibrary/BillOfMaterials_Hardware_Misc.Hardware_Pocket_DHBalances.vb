' Adds sash balances and pivot pin clutches to each "Jambliner" node of a pocket double hung
' window's bill of materials. For every glass sub-unit it derives a padded sash weight. For each
' jamb side that the sub unit type answer allows, it measures a balance length from a temporary
' part's cut length. Balance sizes come from attribute group 444 rows for the 726 Series, a clutch
' number comes from group 397, and a part is created; when no size fits, a special-order custom
' balance is written instead. If only half the weight fits a balance, the node's children are
' marked for removal and the work is handed to Hardware_Class5Balances; otherwise a closing clutch
' line is added with one clutch per side processed.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient

Imports TormeVex
Imports WeltaRia
Partial Public Class BillOfMaterials_Hardware_Misc
    Inherits VSAPKLibrary

#Region " Pocket Windows "

#Region " Double Hung "

    ''' <summary>
    ''' Hardware: DHBalances
    ''' </summary>
    Private Sub Hardware_Pocket_DHBalances(ByVal SourceWindow As Window, ByVal oMLB As MultilevelBom)

        'this macro should only be used with pocket double hung windows
        Dim prodSeqCode As String = CustomString("ReturnProductSequenceCodeFrame", SourceWindow.ParentCommon, SourceWindow)
        Dim attrVal As String = ""
        Dim attr2 As String = ""
        ' attr2 and attr3 live at method level, so attr3 keeps the last clutch number found across
        ' sides and sashes; when a clutch lookup matches no row, the previous number (or the empty
        ' string) is what gets passed to CreatePartByLookup.
        Dim attr3 As String = ""
        ' Also method level, so the rating recorded here on one side or sash carries into later
        ' ones and can decide whether the half-weight retry runs there.
        Dim clutchOversize As Single = 0.0

        ' Only top-level children named "Jambliner" receive hardware; if several carry that name,
        ' each gets its own full set of balances and clutches.
        For Each oMasterUnitMLB As MultilevelBom In oMLB

            If oMasterUnitMLB.Name = "Jambliner" Then 'caught whenever writtng to the "Jambliner" section

                Dim unitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
                Dim bIsPocket As Boolean = CC_IsPocketWindow(SourceWindow)
                Dim pname As String = CustomString("ReturnWindowProductName", Nothing, SourceWindow)
                Dim SeriesName As String = SourceWindow.SeriesName
                ' Created once per Jambliner node and shared by every sash and side, so callouts
                ' and part names added for one part stay in the list handed to every later
                ' CreatePartByLookup call.
                Dim oProductInstructionList As New MultilevelBomInstructionList

                'The balance(s) should be spec'd based off of the sash weight
                'sashsplit:
                'Left w/ Balances, Right w/ Balances -> balances on that side only
                'empty or All -> balances on both sides
                Dim sashSplit As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sub Unit Type", True, "")
                ' The window's "Unit" node; the chosen balance sizes are written onto it as
                ' callouts as well as onto the parts.
                Dim oUnitMLB As MultilevelBom = SourceWindow.MultiLevelBOM.Item("Unit")
                ' Shared across every temporary length measurement and every custom balance; each
                ' custom balance adds a PurchaseDescription here, so later custom parts also
                ' receive the earlier descriptions.
                Dim oAssemblyList As New MultilevelBomInstructionList

                'sash code below - uses glass to decide when to add a balance and what value to use
                If bIsPocket Then

                    ' Find all glass sub units of the window
                    Dim strList As String = ""
                    Dim totalWeight As Single = 0
                    ' Counts each jamb side that passes the side filter, not each glass: two
                    ' sashes with balances on both sides give 4, which becomes the clutch
                    ' quantity.
                    Dim glassCount As Integer = 0
                    Dim balanceCount As Integer = 0
                    Dim myCommon As VSACommon = SourceWindow.ParentCommon

                    ' The loop variable is the glass sub-unit itself; each one gets its own
                    ' "Balance" node that collects the parts for all of its sides.
                    For Each balance As Window In CommonConstants.FindSubUnits(SourceWindow, "Glass")
                        Dim customBalance As MultilevelBom = New MultilevelBom("Balance", 1)
                        customBalance.Description = "Balance"
                        ' Sub-units named anything other than "Upper Glass" or "Lower Glass" keep
                        ' a weight of 0, which skips the table search and ends in a custom balance
                        ' marked "TBD".
                        Dim sashWeight As Single = 0.0
                        If balance.SubUnitName = "Upper Glass" Then
                            ' The calculated weight is padded by 5% and rounded to one decimal
                            ' away from zero: 17.3 becomes 18.165 and is stored as 18.2, and 20
                            ' becomes 21.0.
                            sashWeight = SharedLibrary.MathHelpers.Round(CustomValue("CalculateTopSashWeight", Nothing, SourceWindow) * 1.05, 1, CommonLibrary.GeneralMath.RoundDirection.AwayFromZero)
                            customBalance.Instructions.Add(New MultilevelBomInstruction("Top Sash Weight", sashWeight))
                        ElseIf balance.SubUnitName = "Lower Glass" Then
                            sashWeight = SharedLibrary.MathHelpers.Round(CustomValue("CalculateBottomSashWeight", Nothing, SourceWindow) * 1.05, 1, CommonLibrary.GeneralMath.RoundDirection.AwayFromZero)
                            customBalance.Instructions.Add(New MultilevelBomInstruction("Bottom Sash Weight", sashWeight))
                        End If

                        ' Segments come only from the sub-unit's first glass; their lengths are
                        ' computed, then rotated before their orientation names are tested below.
                        Dim csegsB As CompSegment() = SharedLibrary.CalcComLengthHelpers.CalcCompLengths(SharedLibrary.CalcComLengthHelpers.GetCompSegments(balance.glass(0).GlassSegments, balance.WindowType, balance.Facing), Nothing)
                        csegsB = RotateCompSegments(csegsB)

                        Dim csb As CompSettings = New CompSettings
                        ' With no segments no balance part is made for this sash, but its empty
                        ' "Balance" node is still added to the Jambliner node afterwards.
                        If Not csegsB Is Nothing Then
                            For Each csv As CompSegment In csegsB
                                Dim componentLocation As String = csv.Orientation.ToString
                                Dim y_offset As Single = 0.0
                                Dim x_offset As Single = 0.0
                                ' The same length is passed for both length arguments of the comp
                                ' settings call below.
                                Dim componentX_length As Single = 1.9297F
                                ' Side filter: "Left w/ Balances" keeps only the left segment,
                                ' "Right w/ Balances" only the right, and an empty answer or any
                                ' answer containing "All" keeps both; top and bottom segments
                                ' never pass, and any other answer skips every side.
                                If ((sashSplit = "Left w/ Balances") And componentLocation = "LeftSide") Or ((sashSplit = "Right w/ Balances") And componentLocation = "RightSide") Or (((sashSplit = "") Or sashSplit.Contains("All")) And ((componentLocation = "LeftSide") Or (componentLocation = "RightSide"))) Then
                                    Select Case componentLocation
                                        Case "LeftSide", "RightSide"
                                            Dim componentY_length As Single = 0.0

                                            ' These offsets feed the temporary part that measures
                                            ' the balance length; Trapezoid, Paris1 and RenSquare
                                            ' use the same pair, and every other shape uses ±1.
                                            If SourceWindow.Shape = WindowTypes.Trapezoid Then
                                                Select Case balance.SubUnitName
                                                    Case "Upper Glass"
                                                        y_offset = -3.15625
                                                        x_offset = 0
                                                    Case "Lower Glass"
                                                        y_offset = 2.5
                                                        x_offset = 2.5
                                                End Select
                                            ElseIf SourceWindow.Shape = WindowTypes.Paris1 Then
                                                Select Case balance.SubUnitName

                                                    Case "Upper Glass"
                                                        y_offset = -3.15625
                                                        x_offset = 0
                                                    Case "Lower Glass"
                                                        y_offset = 2.5
                                                        x_offset = 2.5

                                                End Select
                                            ElseIf SourceWindow.Shape = WindowTypes.RenSquare Then
                                                Select Case balance.SubUnitName
                                                    Case "Upper Glass"
                                                        y_offset = -3.15625
                                                        x_offset = 0
                                                    Case "Lower Glass"
                                                        y_offset = 2.5
                                                        x_offset = 2.5
                                                End Select
                                            Else
                                                Select Case balance.SubUnitName
                                                    Case "Upper Glass"
                                                        y_offset = -1
                                                        x_offset = 1
                                                    Case "Lower Glass"
                                                        y_offset = 1
                                                        x_offset = 1

                                                End Select
                                            End If

                                            ' A throwaway node: only the Cut Length of its last
                                            ' part is read, and it is never added to the output.
                                            Dim line1 As MultilevelBom = New MultilevelBom("Temp Asssembly", 1)

                                            ' Determine component length for balances
                                            CreatePartGeoBOM_GetCompSettings(0, 0, 0, 0, y_offset, componentX_length, x_offset, componentX_length, "", "", "", "", "", "", "", "", "", "", "", "", "", "", csb)
                                            ' If the temporary part cannot be created, the length
                                            ' stays 0, so only table rows listing a length of 0
                                            ' can match it.
                                            If CreatePartGeoBOM_CreatePart("Temp", "Temp", "Temp", "Temp", 0.0, csb, balance, line1, csegsB, csv, oAssemblyList) = True Then
                                                ' Rounded up to two decimals (34.561 becomes 34.57);
                                                ' table lengths are later compared for exact
                                                ' equality, so they must be stored at that
                                                ' precision.
                                                componentY_length = SharedLibrary.MathHelpers.Round(GetInstructionValues_Numeric(line1.Parts(line1.Parts.Count - 1).Instructions.Item("Cut Length")), 2, CommonLibrary.GeneralMath.RoundDirection.Up)
                                            End If

                                            Dim oDimensions As Dimension = SourceWindow.Dimensions("Sash Split")
                                            Dim customSashSplit As Dimension = SourceWindow.Dimensions("Custom Sash Split")
                                            ' When the sash split answer contains "Reverse", or
                                            ' contains "Custom" with a custom value below 50, the
                                            ' lower sash's balance length becomes half the window
                                            ' height plus 5, so a height of 60 gives 35; the upper
                                            ' sash keeps its measured length.
                                            If oDimensions IsNot Nothing AndAlso oDimensions.CurrentAnswer IsNot Nothing Then
                                                If oDimensions.CurrentAnswer.BackendName.Contains("Reverse") OrElse (oDimensions.CurrentAnswer.BackendName.Contains("Custom") AndAlso customSashSplit IsNot Nothing AndAlso customSashSplit.Value < 50) Then
                                                    ' Capture changes to existing sash split logic.
                                                    If balance.SubUnitName = "Lower Glass" Then
                                                        componentY_length = ((SourceWindow.Height / 2) + 5)
                                                    End If
                                                End If
                                            End If
                                            ' Incremented before any lookup, so sides that end in
                                            ' a custom balance still add a clutch.
                                            glassCount = glassCount + 1
                                            Dim balanceAttr3 As String = ""
                                            Dim balanceAttrVal As String = ""
                                            Dim balanceValue As String = ""
                                            Dim balanceAttrGroup As String = ""
                                            ' Rows in group 444 are read as AttrValue = balance
                                            ' size, Attr2 = balance length, Attr3 = the most sash
                                            ' weight it carries.
                                            balanceAttrGroup = "444"
                                            Dim balanceProduct As String = "726 Series"
                                            Dim finalBalanceSRP As Single = 0
                                            If balanceAttrGroup = "" Or balanceAttrGroup = Nothing Then
                                                Exit Sub
                                            End If
                                            Dim balanceDescrFilterSQL As String = "SELECT AttrValue, Attr2, Attr3 FROM Attributes WHERE GroupID = " & balanceAttrGroup & " AND Attr1 = '" & balanceProduct & "'"
                                            Dim balancePartDS As DataTable = Nothing

                                            FillAttributeDataset(balanceDescrFilterSQL, balancePartDS)

                                            Dim sashLen As Single = 0.0
                                            Dim balanceSize As String = ""
                                            Dim balanceLength As Single = 0.0
                                            Dim balanceSRP As Single = 0.0

                                            ' First pass: search for a single balance that carries
                                            ' the whole padded weight.
                                            For Each row As DataRow In balancePartDS.Rows
                                                If Not row Is Nothing Then
                                                    Dim actualWidth As Single = 0.0
                                                    Dim actualHeight As Single = 0.0
                                                    Dim actualGlassHeight As Single = 0.0
                                                    ' The loop exits after the first glass, so width and
                                                    ' height always come from the window's first glass.
                                                    ' For the lower sash with a "Cottage" or exactly
                                                    ' "Custom" split, the height is the average of the
                                                    ' first two glass heights: 30 and 24 give 27.00.
                                                    For Each g As Glass In SourceWindow.glass
                                                        actualWidth = SharedLibrary.MathHelpers.Round(g.Width, 2, CommonLibrary.GeneralMath.RoundDirection.AwayFromZero)
                                                        actualHeight = SharedLibrary.MathHelpers.Round(g.Height, 2, CommonLibrary.GeneralMath.RoundDirection.AwayFromZero)
                                                        actualGlassHeight = SharedLibrary.MathHelpers.Round(g.Height, 2, CommonLibrary.GeneralMath.RoundDirection.Up)
                                                        If oDimensions IsNot Nothing AndAlso oDimensions.CurrentAnswer IsNot Nothing AndAlso (oDimensions.CurrentAnswer.BackendName.Contains("Cottage") Or oDimensions.CurrentAnswer.BackendName = "Custom") AndAlso balance.SubUnitName = "Lower Glass" Then
                                                            Dim TopandBottomGlassHeight_1 As Single = SourceWindow.glass(0).Height
                                                            Dim TopandBottomGlassHeight_2 As Single = SourceWindow.glass(1).Height
                                                            actualHeight = SharedLibrary.MathHelpers.Round((TopandBottomGlassHeight_1 + TopandBottomGlassHeight_2) / 2, 2, CommonLibrary.GeneralMath.RoundDirection.AwayFromZero)
                                                        End If
                                                        Exit For
                                                    Next
                                                    ' A zero weight skips every row, which leads to the
                                                    ' custom "TBD" balance.
                                                    If sashWeight > 0 Then
                                                        balanceSize = CStr(row("AttrValue"))
                                                        'the balance values of the previous attribute pull are being set in the following variables;
                                                        Dim targetWidth As Single = actualWidth
                                                        Dim targetHeight As Single = 0
                                                        If balance.SubUnitName = "Upper Glass" Then
                                                            targetHeight = actualGlassHeight
                                                        Else
                                                            targetHeight = actualHeight
                                                        End If

                                                        ' Both columns must parse; And evaluates both calls,
                                                        ' so both values are refreshed from this row before
                                                        ' the test.
                                                        If Single.TryParse(row("Attr2"), balanceLength) And Single.TryParse(row("Attr3"), balanceSRP) Then
                                                            'compare parts from attributes with balance part sheets...
                                                            'if part equals window values compare part data sheet to the window's sash weight...
                                                            If balanceLength = componentY_length AndAlso sashWeight <= balanceSRP AndAlso (balanceSRP < finalBalanceSRP Or balanceValue = "") Then
                                                                finalBalanceSRP = balanceSRP
                                                                balanceValue = balanceSize
                                                            ElseIf balanceLength = componentY_length AndAlso balanceValue = "" Then
                                                                clutchOversize = balanceSRP
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next
                                            ' Quantity handed to CreatePartByLookup; it becomes 2
                                            ' only when the half-weight search succeeds.
                                            Dim intCount As Integer = 1
                                            'if no balance is currently selected, try finding one on half the sash weight
                                            If balanceValue = "" AndAlso sashWeight > clutchOversize Then
                                                Dim sashWeightOverTwo As Single = SharedLibrary.MathHelpers.Round((sashWeight / 2), 1, CommonLibrary.GeneralMath.RoundDirection.AwayFromZero)
                                                For Each row As DataRow In balancePartDS.Rows
                                                    If Not row Is Nothing Then
                                                        balanceSize = CStr(row("AttrValue"))
                                                        ' Nothing is selected yet when this loop starts, so
                                                        ' the first fitting row is accepted and only lower
                                                        ' ratings can replace it.
                                                        If (Single.TryParse(row("Attr2"), balanceLength) And Single.TryParse(row("Attr3"), balanceSRP)) AndAlso balanceLength = componentY_length AndAlso sashWeightOverTwo <= balanceSRP AndAlso (balanceSRP < finalBalanceSRP Or balanceValue = "") Then
                                                            finalBalanceSRP = balanceSRP
                                                            balanceValue = balanceSize
                                                            intCount = 2
                                                        End If
                                                    End If
                                                Next
                                            End If

                                            balanceAttrVal = balanceValue
                                            If balanceAttrVal <> "" Then
                                                Dim rmBal As Boolean = False
                                                ' A paired balance hands the window over: each child
                                                ' of the Jambliner node gets a RemoveAssembly
                                                ' instruction, Hardware_Class5Balances is called,
                                                ' and Exit Sub ends the whole routine. This skips
                                                ' the remaining sides and sashes, the addition of
                                                ' this sash's node and the clutch line.
                                                If intCount = 2 Then
                                                    'remove balance count if needed
                                                    For Each bline As MultilevelBom In oMasterUnitMLB
                                                        If oMasterUnitMLB.Count > 0 Then
                                                            Dim bomInst As MultilevelBomInstruction = New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
                                                            bline.Instructions.Add(bomInst)
                                                        End If
                                                    Next
                                                    Hardware_Class5Balances(SourceWindow, oMLB)
                                                    Exit Sub
                                                End If
                                                Dim balPartName As String = ""
                                                Dim balPartDesc As String = ""
                                                Dim topCallout As String = ""
                                                Dim bottomCallout As String = ""
                                                'upper sash balance determination
                                                If balance.SubUnitName = "Upper Glass" Then
                                                    ' The description becomes the balance size followed
                                                    ' by its sash and hand, for example "<size>, Balance
                                                    ' Top Sash LH".
                                                    strList = balanceAttrVal
                                                    If componentLocation = "LeftSide" Then
                                                        strList = strList & ", Balance Top Sash LH"
                                                    ElseIf componentLocation = "RightSide" Then
                                                        strList = strList & ", Balance Top Sash RH"
                                                    End If

                                                    topCallout = balanceAttrVal
                                                    ' The callout goes both to the shared instruction
                                                    ' list and to the Unit node.
                                                    oProductInstructionList.Add(New MultilevelBomInstruction("Top Sash Balance Callout", topCallout))
                                                    AddNewAssemblyInstruction(oUnitMLB, "Top Sash Balance Callout", topCallout)
                                                    attr2 = topCallout
                                                    ' Group 397 maps balance sizes to clutch numbers:
                                                    ' each row whose Attr2 equals the chosen size sets
                                                    ' attr3 to its AttrValue, and the last such row
                                                    ' wins.
                                                    balanceAttrGroup = "397" 'retrieve the balance clutch
                                                    balanceProduct = "726 Series"
                                                    balanceDescrFilterSQL = "SELECT AttrValue, Attr2, Attr3 FROM Attributes WHERE GroupID = " & balanceAttrGroup & " AND Attr1 = '" & balanceProduct & "'"
                                                    ' The same table variable is refilled with the
                                                    ' clutch rows; the balance rows are no longer needed
                                                    ' at this point.
                                                    FillAttributeDataset(balanceDescrFilterSQL, balancePartDS)
                                                    For Each row As DataRow In balancePartDS.Rows
                                                        If Not row Is Nothing Then
                                                            attr2 = CStr(row("Attr2"))
                                                            Dim clutchNum As String = CStr(row("AttrValue"))
                                                            If balance.SubUnitName = "Upper Glass" AndAlso attr2 = balanceAttrVal Then
                                                                attr3 = clutchNum
                                                            End If
                                                        End If
                                                    Next
                                                    oProductInstructionList.Add(New MultilevelBomInstruction("Component Part Name", strList))
                                                    ' The clutch number is used as the lookup key and
                                                    ' the count is always 1 here, because a count of 2
                                                    ' has already left the routine.
                                                    CreatePartByLookup(customBalance, "Hardware", "BBL", attr3, strList, intCount, "", "Balance", prodSeqCode, oProductInstructionList, Nothing)
                                                    'lower sash balance determination
                                                ElseIf balance.SubUnitName = "Lower Glass" Then
                                                    strList = balanceAttrVal
                                                    If componentLocation = "LeftSide" Then
                                                        strList = strList & ", Balance Bottom Sash LH"
                                                    ElseIf componentLocation = "RightSide" Then
                                                        strList = strList & ", Balance Bottom Sash RH"
                                                    End If

                                                    ' Mirrors the upper sash branch, using the lower
                                                    ' sash callout instruction names.
                                                    bottomCallout = balanceAttrVal
                                                    oProductInstructionList.Add(New MultilevelBomInstruction("Bottom Sash Balance Callout", bottomCallout))
                                                    AddNewAssemblyInstruction(oUnitMLB, "Bottom Sash Balance Callout", bottomCallout)
                                                    attr2 = bottomCallout
                                                    balanceAttrGroup = "397" 'retrieve the balance clutch
                                                    balanceProduct = "726 Series"
                                                    balanceDescrFilterSQL = "SELECT AttrValue, Attr2, Attr3 FROM Attributes WHERE GroupID = " & balanceAttrGroup & " AND Attr1 = '" & balanceProduct & "'"
                                                    FillAttributeDataset(balanceDescrFilterSQL, balancePartDS)
                                                    For Each row As DataRow In balancePartDS.Rows
                                                        If Not row Is Nothing Then
                                                            attr2 = CStr(row("Attr2"))
                                                            Dim clutchNum As String = CStr(row("AttrValue"))
                                                            ' bottomCallout equals the chosen balance size, so
                                                            ' this is the same size-to-clutch match as for the
                                                            ' upper sash.
                                                            If balance.SubUnitName = "Lower Glass" AndAlso attr2 = bottomCallout Then
                                                                attr3 = clutchNum
                                                            End If
                                                        End If
                                                    Next
                                                    oProductInstructionList.Add(New MultilevelBomInstruction("Component Part Name", strList))
                                                    ' The lower sash balance is created on the same
                                                    ' terms as the upper one: clutch number as key,
                                                    ' quantity 1.
                                                    CreatePartByLookup(customBalance, "Hardware", "BBL", attr3, strList, intCount, "", "Balance", prodSeqCode, oProductInstructionList, Nothing)
                                                End If
                                            Else
                                                'no balance found, so a custom balance is special ordered
                                                If balanceValue = "" Then
                                                    ' In this branch no size was chosen, so the balance
                                                    ' always becomes "Custom".
                                                    balanceValue = "Custom"
                                                End If
                                                Dim ActualWidthCSF As Single = 0
                                                Dim ClutchSF As Single = 0
                                                For Each g As Glass In SourceWindow.glass
                                                    ActualWidthCSF = SharedLibrary.MathHelpers.Round(g.Width, 2, CommonLibrary.GeneralMath.RoundDirection.AwayFromZero)
                                                    ClutchSF = SharedLibrary.MathHelpers.Round(g.Height, 2, CommonLibrary.GeneralMath.RoundDirection.AwayFromZero)
                                                Next
                                                ' Builds a purchase description with the inch mark
                                                ' from Chr(34): length 35 and weight 21 give Custom
                                                ' Balance, (35" HT, 21 LBS), and a weight of 0 gives
                                                ' Custom Balance, (35" HT, TBD  LBS).
                                                If balanceValue = "Custom" Then
                                                    strList = "Custom Balance, ("
                                                    strList = strList & componentY_length & Chr(34) & " HT, "
                                                    If sashWeight = 0 Then
                                                        strList = strList & "TBD "
                                                    Else
                                                        strList = strList & sashWeight
                                                    End If
                                                    strList = strList & " LBS)"
                                                End If
                                                oAssemblyList.Add(New MultilevelBomInstruction("PurchaseDescription", strList))
                                                ' Custom balances always use the generic "Hardware -
                                                ' Balances" lookup with a quantity of 1.
                                                CreatePartByLookup(customBalance, "Hardware", "BBL", "Hardware - Balances", strList, 1, "", "Balance", prodSeqCode, oAssemblyList, Nothing)
                                                ' The part just created is taken to be the last one
                                                ' on this sash's node and is flagged for special
                                                ' order.
                                                Dim TempPart As MultilevelBomPart = customBalance.Parts(customBalance.Parts.Count - 1)
                                                If TempPart IsNot Nothing Then
                                                    TempPart.SpecialOrder = True
                                                End If
                                            End If
                                    End Select
                                End If

                            Next

                        End If

                        ' The sash's node is added after all of its sides are handled, even when
                        ' none passed the filter and it holds no parts.
                        oMasterUnitMLB.Add(customBalance)
                    Next
                    'count the number of clutches for the hardware bom
                    strList = "Pivot Pin Clutch"
                    oProductInstructionList.Add(New MultilevelBomInstruction("Component Part Name", "Pivot Pin Clutch"))
                    ' One clutch line on the Jambliner node itself, with a quantity equal to the
                    ' number of sides counted; it is still called when that count is 0.
                    CreatePartByLookup(oMasterUnitMLB, "Hardware", "BBL", "5139780", strList, glassCount, "", "Clutch", prodSeqCode, oProductInstructionList, Nothing)
                End If

            End If
        Next

    End Sub

#End Region

#End Region

End Class
