' Adds balance-related parts and instructions for Latitude and Windquest hung windows to a
' multilevel bill of materials. AddNewJamblinerParts reads configuration answers and sub-unit
' heights. For each upper and lower glass sub-unit it computes the sash weight, picks a balance
' callout from the Attributes table, and adds a left and right part per coil segment, plus weight,
' callout and balance-location instructions. Coil counts from that loop then size the Windquest
' coil supports and side sash stops, while the Latitude path adds brackets, balance covers and
' sash stops instead. Each added part is read back as the last entry of oAssembly.Parts, so
' nothing else may append there in between.
Imports WeltaRia.VSACommon
Imports WeltaRia.VSAPKLibrary

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary


#Region " DUPLICATE JAMBLINER PARTS"

  ''' <summary>
  ''' Everything goes into oAssembly: its Parts receive the new BOM parts and its Instructions
  ''' receive the sash weights, callouts and balance locations, while oMlb is only handed on to
  ''' AddPartsAndInstructions. Windows whose series is neither Latitude nor Windquest, or whose
  ''' product is not one of the three hung variants tested below, get nothing added. The method
  ''' returns nothing and keeps no state between calls.
  ''' </summary>
  Private Sub AddNewJamblinerParts(ByVal oWindow As Window, ByVal oMlb As CommonLibrary.MultilevelBom, ByVal oAssembly As CommonLibrary.MultilevelBom)
     'Create window specific part to pass to AddPartsAndInstructions()
     Dim strPartNumber As String = "-"
     ' Holds the BOM part name for the next add. It is reassigned before every
     ' AddPartsAndInstructions call, and for covers and stops it gets a colour suffix after the
     ' profile and length lookups.
     Dim strPartToCheck As String = ""
     'Instructions and Attributes
     Dim strSeries As String = oWindow.SeriesName.ToString
     Dim strAssyColor As String = oAssembly.Name
     Dim strWindowProduct As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
     Dim strExterieorColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Preserve / Neat+ Coating", True, "")
     Dim strPerformance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
     Dim strExtColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color", True, "")
     Dim strIntFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish", True, "")
     Dim strIntColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Color", True, "")
     Dim strBalCover As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Balance Cover", True, "")
     Dim strProductType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
     ' True when either the Model answer or the product name marks a 3 1/4" replacement frame. A
     ' window whose product name is plain "Double Hung" can therefore still take the
     ' replacement-frame offsets below if its Model answer says so.
     Dim replacementFrame As Boolean = strProductType = "Replacement : 3 1/4"" Frame" Or strWindowProduct.Contains("Replacement : 3 1/4"" Frame")
     Dim bMilenixEgress As Boolean = CSSharedFunctions.CC_MeetsMilenixEgress(oWindow)
     Dim bVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(oWindow)
     ' The Component Part answer has two uses here. The value "Balance Cover" forces balance
     ' covers on, and any value containing "LH" or "RH" cuts the Windquest coil-support and
     ' locking-shoe quantities to one.
     Dim strAddNew As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part", True, "")
     If strAddNew = "Balance Cover" Then
        strBalCover = "Yes"
     End If
     'Attributes
     Dim dblWindowWidth As Single = oWindow.Width  'Window Width
     Dim dblWindowHeight As Single = oWindow.Height  'Window Height
     ' Every part in this method is added under group 217, and both callout queries filter on the
     ' same group number.
     Dim strGroupID As String = "217" ' Balance
     ' Parent key of the form series-product, for example "Latitude Series-Double Hung". The
     ' callout queries rebuild the same text as Attr1, and the group 213 sash stop lookups receive
     ' it as their parent argument.
     Dim strParentID As String = strSeries & "-" & strWindowProduct
     'Sash - Attributes
     Dim dblQuantity As Single = 1
     Dim dblSashHeight As Single = 0
     ' Carries the top sash weight in the Upper Glass branch and is reused for the bottom sash
     ' weight in the Lower Glass branch. Each branch overwrites it before comparing it with the
     ' callout rows.
     Dim dblTopSashWeight As Single = 0 'Weight of Sash
     Dim dblTopHeight As Single = 0 'Height of Upper Glass
     Dim dblBottomHeight As Single = 0 'Height of Lower Glass
     Dim dblTopSashOSMHeight As Single = 0
     Dim dblBottomSashOSMHeight As Single = 0
     Dim bGlassSplit As Boolean = False
     Dim bLatticeOSM As Boolean = False
     Dim bReverseOSM As Boolean = False
     Dim bCustomSplitOSM As Boolean = False
     Dim strGlassSplit As String = ""
     ' Set when the lower balance location is replaced by a fixed limit. B is tested before C when
     ' naming the location instruction and adding the Dimension flag.
     Dim bDimCTooBig As Boolean = False
     Dim bDimBTooBig As Boolean = False
     ' Coil counts per sash: each LH/RH pair of balance parts adds one, so a processed sash ends
     ' with 1 to 4. After the sub-unit loop they choose the Windquest coil-support size and the
     ' side sash stop lengths.
     Dim dblTopBalHt As Single = 0
     Dim dblBottomBalHt As Single = 0
     Dim strPartLookup As String = ""
     Dim strPartProfile As String = "-"
     Dim strPartLength As String = "-"
     ' Cut length handed to the balance cover and sash stop parts. In the Windquest path it starts
     ' at 0 and only the lookups and formulas below change it.
     Dim dblPartEqually As Single = 0
     Dim strBalanceCallout As String = "-"
     ' Locations are kept as strings: numeric results are stored as text and turned back into
     ' numbers with CSng or CDbl. The initial 0 becomes the text "0", which is what gets emitted
     ' when no location branch matches.
     Dim strTopBalanceLoc As String = 0
     Dim strBottomBalanceLoc As String = 0
     ' Set only for a custom split whose upper sub-unit is taller than the lower one; the
     ' location, cover and stop rules treat it like a reverse split.
     Dim bCushionTilt As Boolean = False
     ' Sash heights, OSM heights and split flags are gathered only for the three hung products;
     ' for any other product they keep their zero or False defaults.
     If strWindowProduct = "Double Hung" Or strWindowProduct = "Single Hung" Or strWindowProduct = "Double Hung-Replacement : 3 1/4"" Frame" Then
        ' Sub-unit 0 supplies the upper height and sub-unit 1 the lower height, so these products
        ' need at least two sub-units in that order.
        dblTopHeight = oWindow.SubUnits(0).Height
        dblBottomHeight = oWindow.SubUnits(1).Height
        If strWindowProduct = "Double Hung" Or strWindowProduct = "Double Hung-Replacement : 3 1/4"" Frame" Then
           ' The top sash OSM height is read only for double-hung variants and stays 0 for single
           ' hung. Both OSM heights matter only to the Latitude double-hung sash stop rule further
           ' down.
           dblTopSashOSMHeight = CSSharedFunctions.CustomValue("CalculateTopSashOSMHeight", Nothing, oWindow)
        End If
        If (strWindowProduct = "Double Hung" Or strWindowProduct = "Single Hung" Or strWindowProduct = "Double Hung-Replacement : 3 1/4"" Frame") Then
           dblBottomSashOSMHeight = CSSharedFunctions.CustomValue("CalculateBottomSashOSMHeight", Nothing, oWindow)
        End If
        ' Without a Sash Split dimension every split flag stays False, and the window is handled
        ' as an unsplit sash.
        If oWindow.Dimensions("Sash Split") IsNot Nothing Then
           strGlassSplit = oWindow.Dimensions("Sash Split").CurrentAnswer.ToString
           ' The answer is matched by prefix only: text starting with Cottage, Reverse or Custom
           ' selects lattice, reverse or custom-split handling, and any other answer leaves
           ' bGlassSplit False.
           If strGlassSplit.StartsWith("Cottage") Then
              bLatticeOSM = True
           ElseIf strGlassSplit.StartsWith("Reverse") Then
              bReverseOSM = True
           ElseIf strGlassSplit.StartsWith("Custom") Then
              bCustomSplitOSM = True
              ' Example: a custom split with upper 30 and lower 28 sets bCushionTilt, while 28
              ' over 30 does not. Equal heights set neither this flag nor any of the later custom
              ' top-smaller tests.
              If oWindow.SubUnits(0).Height > oWindow.SubUnits(1).Height Then
                 bCushionTilt = True
              End If
           End If
           If bLatticeOSM Or bReverseOSM Or bCustomSplitOSM Then
              bGlassSplit = True
           End If
        End If
     End If

     ' Only Latitude and Windquest hung windows get jamb liner parts. Everything below sits inside
     ' this test, including the bracket, cover, support and stop sections after the sub-unit loop.
     If ((strSeries = "Latitude Series" Or strSeries = "Windquest Series") And (strWindowProduct = "Double Hung" Or strWindowProduct = "Single Hung" Or strWindowProduct = "Double Hung-Replacement : 3 1/4"" Frame")) Then
        For Each oSubUnit As Window In oWindow.SubUnits
           ' Single hung has no top-sash balances, so only double-hung variants enter the Upper
           ' Glass branch; the Lower Glass branch runs for all three products.
           If oSubUnit.SubUnitName = "Upper Glass" And (strWindowProduct = "Double Hung" Or strWindowProduct = "Double Hung-Replacement : 3 1/4"" Frame") Then
              'Attributes
              dblTopSashWeight = CSSharedFunctions.CustomValue("CalculateTopSashWeight", Nothing, oWindow)
              ' Windquest rounds the top weight up to one decimal, for example 12.31 becomes 12.4,
              ' before it is compared with the callout thresholds. A borderline sash therefore
              ' picks the heavier balance.
              If strSeries = "Windquest Series" Then
                 dblTopSashWeight = CommonLibrary.GeneralMath.Round(dblTopSashWeight, 1, CommonLibrary.GeneralMath.RoundDirection.Up)
              End If
              'Instructions
              Dim oInstruction As New CommonLibrary.MultilevelBomInstruction("Top Sash Weight", dblTopSashWeight)
              ' The instruction records the same weight that is compared against the callout rows:
              ' rounded for Windquest, unrounded for Latitude.
              oAssembly.Instructions.Add(oInstruction)
              'Get the Balance Callout(s)
              Dim strSub As String = "217"
              Dim dblValCheck As Single = 999
              ' Loads every Balance Callout row for this series and product under group 217.
              ' Single quotes in the series and product text are doubled so they stay inside the
              ' SQL string literals. AttrValue is the callout text and Attr3 its weight threshold.
              Dim strBalanceOptionsTop As String = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = " & strSub & " AND Attr1 = '" & Replace(strSeries, "'", "''") & "-" & Replace(strWindowProduct, "'", "''") & "' AND Attr2 = 'Balance Callout'"
              Dim adtTopBalance As DataTable = Nothing
              FillAttributeDataset(strBalanceOptionsTop, adtTopBalance)
              ' Chooses the row with the smallest threshold that is still at least the sash
              ' weight. Example: thresholds 10, 15 and 20 with weight 12.4 pick the row at 15.
              ' Rows at or above 999 are never chosen, and if nothing qualifies the callout stays
              ' "-".
              For Each row As DataRow In adtTopBalance.Rows
                 If row IsNot Nothing Then
                    Dim strCal As String = row.Item("AttrValue")
                    Dim strVal As String = row.Item("Attr3")
                    ' Attr3 must hold numeric text, since CSng raises an exception on anything
                    ' else and ends the whole method.
                    If CSng(strVal) >= dblTopSashWeight Then
                       If CSng(strVal) < dblValCheck Then
                          dblValCheck = CSng(strVal)
                          strBalanceCallout = strCal
                       End If
                    End If
                 End If
              Next
              ' Windquest callouts separate coil segments with "/", and Latitude callouts with
              ' "-". Example: "A/B" for Windquest yields two segments, while a Latitude callout
              ' left at "-" splits into two empty segments and gives a count of 2.
              Dim strBalAry As Array = Split(strBalanceCallout, "/") 'Grab all balance variations
              If strSeries = "Latitude Series" Then
                 strBalAry = Split(strBalanceCallout, "-") 'Grab all balance variations
              End If
              Dim strCoil1 As String = ""
              Dim strCoil2 As String = ""
              Dim strCoil3 As String = ""
              Dim strCoil4 As String = ""
              Dim BSParity As Integer = 0
              ' BSParity ends up as the number of segments, that is, the number of coils. It
              ' drives how many LH/RH part pairs follow and the Windquest location offsets.
              For Each row As String In strBalAry
                 BSParity += 1
              Next
              ' Copies the first four segments into strCoil1 to strCoil4. Further segments get no
              ' variable, so at most four coil pairs are added even if BSParity is larger.
              If BSParity >= 1 Then
                 strCoil1 = strBalAry(0)
                 If BSParity >= 2 Then
                    strCoil2 = strBalAry(1)
                    If BSParity >= 3 Then
                       strCoil3 = strBalAry(2)
                       If BSParity >= 4 Then
                          strCoil4 = strBalAry(3)
                       End If
                    End If
                 End If
              End If
              ' strCoil variable is checked to determine the proper clutch for the coil holder being used
              strPartToCheck = "Balance Top Sash LH"
              ' Latitude names the first pair as balances, while Windquest names each coil spring
              ' by its position, 1 to 4.
              If strSeries = "Windquest Series" Then
                 strPartToCheck = "Coil Spring 1 Top Sash LH"
              End If
              dblQuantity = 1

              Dim strOrientCheck As String = ""
              strOrientCheck = strCoil1
              ' Clutch rule for the first coil: a Latitude segment containing "T" uses a coil
              ' holder, and every other first coil, including all Windquest ones, gets the clutch
              ' for its side.
              Dim strClutch As String = "LH Clutch"
              If strSeries = "Latitude Series" And strOrientCheck.Contains("T") Then
                 strClutch = "Coil Holder"
              End If
              ' Part name, quantity and parent key come first, and strClutch and strOrientCheck
              ' fill the next two slots. Of the trailing name/value pairs, only Quantity and Part
              ' Type are set.
              AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strClutch, strOrientCheck, "Quantity", dblQuantity, "Part Type", "Balance", "-", "-", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
              ' Reads back the part just appended so the two component-part names can be attached
              ' to it. This depends on the preceding call having left its part at the end of
              ' oAssembly.Parts.
              Dim iPart As CommonLibrary.MultilevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
              AddNewPartInstruction(iPart, "Component Part Name", "Balance Top Sash LH") 'NEW
              AddNewPartInstruction(iPart, "Component Part Name 2", "Coil Spring Top Sash LH") 'NEW
              ' Counted once per pair, on the LH side, so dblTopBalHt ends equal to the number of
              ' coil pairs added, at most four.
              dblTopBalHt = dblTopBalHt + 1
              'Balances
              strPartToCheck = "Balance Top Sash RH"
              If strSeries = "Windquest Series" Then
                 strPartToCheck = "Coil Spring 1 Top Sash RH"
              End If
              dblQuantity = 1
              strClutch = "RH Clutch"
              If strSeries = "Latitude Series" And strOrientCheck.Contains("T") Then
                 strClutch = "Coil Holder"
              End If
              AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strClutch, strOrientCheck, "Quantity", dblQuantity, "Part Type", "Balance", "-", "-", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
              iPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
              AddNewPartInstruction(iPart, "Component Part Name", "Balance Top Sash RH") 'NEW
              AddNewPartInstruction(iPart, "Component Part Name 2", "Coil Spring Top Sash RH") 'NEW
              ' Each coil beyond the first adds one more LH/RH pair. The blocks for BSParity above
              ' 1, 2 and 3 use segments 2, 3 and 4 in turn.
              If BSParity > 1 Then
                 'Holder
                 'Support
                 'Balances 1
                 strPartToCheck = "Coil Holder LH Top Sash 1"
                 If strSeries = "Windquest Series" Then
                    strPartToCheck = "Coil Spring 2 Top Sash LH"
                 End If
                 dblQuantity = 1
                 strOrientCheck = strCoil2
                 ' For extra coils the default flips: they start as coil holders, and only
                 ' Latitude segments without "T" get a clutch. Windquest extra coils therefore
                 ' always use "Coil Holder".
                 strClutch = "Coil Holder"
                 If strSeries = "Latitude Series" And Not strOrientCheck.Contains("T") Then
                    strClutch = "LH Clutch"
                 End If
                 AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strClutch, strOrientCheck, "Quantity", dblQuantity, "Part Type", "Balance", "-", "-", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
                 iPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                 AddNewPartInstruction(iPart, "Component Part Name", "Balance Top Sash LH") 'NEW
                 AddNewPartInstruction(iPart, "Component Part Name 2", "Coil Spring Top Sash LH") 'NEW
                 dblTopBalHt = dblTopBalHt + 1
                 strPartToCheck = "Coil Holder RH Top Sash 1"
                 If strSeries = "Windquest Series" Then
                    strPartToCheck = "Coil Spring 2 Top Sash RH"
                 End If
                 strClutch = "Coil Holder"
                 If strSeries = "Latitude Series" And Not strOrientCheck.Contains("T") Then
                    strClutch = "RH Clutch"
                 End If
                 AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strClutch, strOrientCheck, "Quantity", dblQuantity, "Part Type", "Balance", "-", "-", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
                 iPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                 AddNewPartInstruction(iPart, "Component Part Name", "Balance Top Sash RH") 'NEW
                 AddNewPartInstruction(iPart, "Component Part Name 2", "Coil Spring Top Sash RH") 'NEW
              End If
              If BSParity > 2 Then
                 'Holder
                 'Support
                 'Balances 2
                 strPartToCheck = "Coil Holder LH Top Sash 2"
                 ' The third and fourth pairs repeat the same naming, clutch and counting rules
                 ' with segments 3 and 4.
                 If strSeries = "Windquest Series" Then
                    strPartToCheck = "Coil Spring 3 Top Sash LH"
                 End If
                 dblQuantity = 1
                 strOrientCheck = strCoil3
                 strClutch = "Coil Holder"
                 If strSeries = "Latitude Series" And Not strOrientCheck.Contains("T") Then
                    strClutch = "LH Clutch"
                 End If
                 AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strClutch, strOrientCheck, "Quantity", dblQuantity, "Part Type", "Balance", "-", "-", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
                 iPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                 AddNewPartInstruction(iPart, "Component Part Name", "Balance Top Sash LH") 'NEW
                 AddNewPartInstruction(iPart, "Component Part Name 2", "Coil Spring Top Sash LH") 'NEW
                 dblTopBalHt = dblTopBalHt + 1
                 'Balance RH
                 strPartToCheck = "Coil Holder RH Top Sash 2"
                 If strSeries = "Windquest Series" Then
                    strPartToCheck = "Coil Spring 3 Top Sash RH"
                 End If
                 strClutch = "Coil Holder"
                 If strSeries = "Latitude Series" And Not strOrientCheck.Contains("T") Then
                    strClutch = "RH Clutch"
                 End If
                 AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strClutch, strOrientCheck, "Quantity", dblQuantity, "Part Type", "Balance", "-", "-", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
                 iPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                 AddNewPartInstruction(iPart, "Component Part Name", "Balance Top Sash RH") 'NEW
                 AddNewPartInstruction(iPart, "Component Part Name 2", "Coil Spring Top Sash RH") 'NEW
              End If
              If BSParity > 3 Then
                 'Holder
                 'Support
                 'Balances 3
                 strPartToCheck = "Coil Holder LH Top Sash 3"
                 If strSeries = "Windquest Series" Then
                    strPartToCheck = "Coil Spring 4 Top Sash LH"
                 End If
                 dblQuantity = 1
                 strOrientCheck = strCoil4
                 strClutch = "Coil Holder"
                 If strSeries = "Latitude Series" And Not strOrientCheck.Contains("T") Then
                    strClutch = "LH Clutch"
                 End If
                 AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strClutch, strOrientCheck, "Quantity", dblQuantity, "Part Type", "Balance", "-", "-", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
                 iPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                 AddNewPartInstruction(iPart, "Component Part Name", "Balance Top Sash LH") 'NEW
                 AddNewPartInstruction(iPart, "Component Part Name 2", "Coil Spring Top Sash LH") 'NEW
                 dblTopBalHt = dblTopBalHt + 1
                 'Balance RH
                 strPartToCheck = "Coil Holder RH Top Sash 3"
                 If strSeries = "Windquest Series" Then
                    strPartToCheck = "Coil Spring 4 Top Sash RH"
                 End If
                 strClutch = "Coil Holder"
                 If strSeries = "Latitude Series" And Not strOrientCheck.Contains("T") Then
                    strClutch = "RH Clutch"
                 End If
                 AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strClutch, strOrientCheck, "Quantity", dblQuantity, "Part Type", "Balance", "-", "-", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
                 iPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                 AddNewPartInstruction(iPart, "Component Part Name", "Balance Top Sash RH") 'NEW
                 AddNewPartInstruction(iPart, "Component Part Name 2", "Coil Spring Top Sash RH") 'NEW
              End If
              'Balance Callout Instruction
              Dim oInstruction1 As New CommonLibrary.MultilevelBomInstruction("Top Balance Callout", strBalanceCallout)
              ' strBalanceCallout holds the chosen AttrValue, or "-" when no row qualified.
              Dim strTopBalance As String = oInstruction1.Value ' NEW
              ' Latitude callouts are kept as read, including one-character ones, which match
              ' neither branch. Windquest values are rejoined from the coil segments with "/"; a
              ' count above four matches no case and keeps the callout text as read.
              If strBalanceCallout.Length > 1 And strSeries = "Latitude Series" Then
                 'Do Nothing NEW
              ElseIf strSeries = "Windquest Series" Then
                 ' BalanceParity 1 is Single Coil, 2 is Double...
                 If BSParity = 1 Then
                    oInstruction1.Value = strCoil1
                 ElseIf BSParity = 2 Then
                    oInstruction1.Value = strCoil1 & "/" & strCoil2
                 ElseIf BSParity = 3 Then
                    oInstruction1.Value = strCoil1 & "/" & strCoil2 & "/" & strCoil3
                 ElseIf BSParity = 4 Then
                    oInstruction1.Value = strCoil1 & "/" & strCoil2 & "/" & strCoil3 & "/" & strCoil4
                 End If
              End If
              oAssembly.Instructions.Add(oInstruction1)
              'Balance Location Req.
              If strSeries = "Latitude Series" And (strWindowProduct = "Double Hung" Or strWindowProduct = "Double Hung-Replacement : 3 1/4"" Frame") Then
                 ' Latitude double-hung top location by split type. No split, standard frame,
                 ' upper height 28 gives 38.375. A lattice split with height 60 gives 60/3*2+6.645
                 ' = 46.645, and a reverse split with height 60 gives 28.353. A standard-frame
                 ' custom split with equal upper and lower heights meets no branch and keeps "0".
                 If Not replacementFrame And Not bLatticeOSM And Not bReverseOSM And Not bCustomSplitOSM Then
                    strTopBalanceLoc = dblTopHeight + 10.375
                 ElseIf replacementFrame And Not bLatticeOSM And Not bReverseOSM And Not bCustomSplitOSM Then
                    strTopBalanceLoc = dblTopHeight + 10.344
                 ElseIf Not replacementFrame And bLatticeOSM Then
                    strTopBalanceLoc = dblWindowHeight / 3 * 2 + 6.645
                 ElseIf Not replacementFrame And (bCustomSplitOSM And dblTopHeight < dblBottomHeight) Then
                    strTopBalanceLoc = dblBottomHeight + 10
                 ElseIf replacementFrame And (bLatticeOSM Or (bCustomSplitOSM And dblTopHeight < dblBottomHeight)) Then
                    strTopBalanceLoc = dblBottomHeight + 9.817
                 ElseIf Not replacementFrame And (bReverseOSM Or (bCustomSplitOSM And dblTopHeight > dblBottomHeight)) Then
                    strTopBalanceLoc = dblWindowHeight / 3 + 8.353
                 ElseIf replacementFrame And (bReverseOSM Or (bCustomSplitOSM And dblTopHeight > dblBottomHeight)) Then
                    strTopBalanceLoc = dblWindowHeight / 3 + 7.98
                 End If
              ElseIf strSeries = "Windquest Series" And strWindowProduct = "Double Hung" Then
                 ' Windquest double hung offsets the top balance by 1.734375 from the Upper Glass
                 ' StartY, for example StartY 2 gives 3.734375. If several glass sub-units bore
                 ' that name, the last one in the loop would set the value.
                 For Each oSub As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.Glass)
                    If oSub.SubUnitName = "Upper Glass" Then
                       Dim bTopOfWindow As Single = oSub.StartY
                       strTopBalanceLoc = bTopOfWindow + 1.734375
                    End If
                 Next
              End If
              'Top Balance Location(Decimal) NEW
              Dim oInstruction2 As New CommonLibrary.MultilevelBomInstruction("Top Balance Location", strTopBalanceLoc) 'NEW
              ' The location is emitted twice: here as the decimal text, and below as a fraction.
              oAssembly.Instructions.Add(oInstruction2)
              'Top Balance Location (Fractional Inches) NEW
              Dim oInstruction4 As New CommonLibrary.MultilevelBomInstruction("Top Balance Location (Fractional Inches)", strTopBalanceLoc) 'NEW
              ' CSng reads the stored text back as a number. The fractional copy is then rounded
              ' to the nearest 0.0625 inch (one sixteenth), and an inch mark is appended.
              oInstruction4.Value = CommonLibrary.GeneralMath.ConvertDecimalToFraction(CSng(strTopBalanceLoc), 0.0625, CommonLibrary.GeneralMath.RoundDirection.Nearest) & """" 'NEW
              oAssembly.Instructions.Add(oInstruction4)
           ElseIf oSubUnit.SubUnitName = "Lower Glass" And (strWindowProduct = "Double Hung" Or strWindowProduct = "Single Hung" Or strWindowProduct = "Double Hung-Replacement : 3 1/4"" Frame") Then
              'Attributes
              dblTopSashWeight = CSSharedFunctions.CustomValue("CalculateBottomSashWeight", Nothing, oWindow)
              ' The bottom weight is rounded down for Windquest, for example 12.39 becomes 12.3,
              ' the opposite direction from the top sash.
              If strSeries = "Windquest Series" Then
                 dblTopSashWeight = CommonLibrary.GeneralMath.Round(dblTopSashWeight, 1, CommonLibrary.GeneralMath.RoundDirection.Down)
              End If
              'Instructions
              Dim oInstruction As New CommonLibrary.MultilevelBomInstruction("Bottom Sash Weight", dblTopSashWeight)
              oAssembly.Instructions.Add(oInstruction)
              'Balance Callout Instructions
              strBalanceCallout = "-"
              Dim strSub As String = "217"
              Dim dblValCheck As Single = 999
              Dim strBalanceOptionsBottom As String = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = " & strSub & " AND Attr1 = '" & Replace(strSeries, "'", "''") & "-" & Replace(strWindowProduct, "'", "''") & "' AND Attr2 = 'Balance Callout'"
              Dim adtBottomBalance As DataTable = Nothing
              FillAttributeDataset(strBalanceOptionsBottom, adtBottomBalance)
              ' Same smallest-qualifying-threshold choice as for the top sash, this time against
              ' the bottom weight.
              For Each row As DataRow In adtBottomBalance.Rows
                 If row IsNot Nothing Then
                    Dim strCal As String = row.Item("AttrValue")
                    Dim strVal As String = row.Item("Attr3")
                    If CSng(strVal) >= dblTopSashWeight Then
                       If CSng(strVal) < dblValCheck Then
                          dblValCheck = CSng(strVal)
                          strBalanceCallout = strCal
                       End If
                    End If
                 End If
              Next
              Dim strBalAry As Array = Split(strBalanceCallout, "/") 'Grab all balance variations
              If strSeries = "Latitude Series" Then
                 strBalAry = Split(strBalanceCallout, "-") 'Grab all balance variations
              End If
              Dim strCoil1 As String = ""
              Dim strCoil2 As String = ""
              Dim strCoil3 As String = ""
              Dim strCoil4 As String = ""
              Dim BSParity As Integer = 0
              For Each row As String In strBalAry
                 BSParity += 1
              Next
              If BSParity >= 1 Then
                 strCoil1 = strBalAry(0)
                 If BSParity >= 2 Then
                    strCoil2 = strBalAry(1)
                    If BSParity >= 3 Then
                       strCoil3 = strBalAry(2)
                       If BSParity >= 4 Then
                          strCoil4 = strBalAry(3)
                       End If
                    End If
                 End If
              End If
              Dim strOrientCheck As String = ""
              strOrientCheck = strCoil1
              ' Bottom part names use "Btm", while the component-part instructions attached below
              ' spell out "Bottom".
              strPartToCheck = "Balance Btm Sash LH"
              If strSeries = "Windquest Series" Then
                 strPartToCheck = "Coil Spring 1 Btm Sash LH"
              End If
              dblQuantity = 1
              Dim strClutch As String = "LH Clutch"
              If strSeries = "Latitude Series" And strOrientCheck.Contains("T") Then
                 strClutch = "Coil Holder"
              End If
              AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strClutch, strOrientCheck, "Quantity", dblQuantity, "Part Type", "Balance", "-", "-", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
              'Balances
              dblBottomBalHt = dblBottomBalHt + 1
              ' The bottom count is bumped right after the LH add rather than at the end of the
              ' pair; the total still comes out as one per pair.
              Dim iPart As CommonLibrary.MultilevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
              AddNewPartInstruction(iPart, "Component Part Name", "Balance Bottom Sash LH") 'NEW
              AddNewPartInstruction(iPart, "Component Part Name 2", "Coil Spring Bottom Sash LH") 'NEW
              strPartToCheck = "Balance Btm Sash RH"
              If strSeries = "Windquest Series" Then
                 strPartToCheck = "Coil Spring 1 Btm Sash RH"
              End If
              strClutch = "RH Clutch"
              If strSeries = "Latitude Series" And strOrientCheck.Contains("T") Then
                 strClutch = "Coil Holder"
              End If
              AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strClutch, strOrientCheck, "Quantity", dblQuantity, "Part Type", "Balance", "-", "-", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
              iPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
              AddNewPartInstruction(iPart, "Component Part Name", "Balance Bottom Sash RH") 'NEW
              AddNewPartInstruction(iPart, "Component Part Name 2", "Coil Spring Bottom Sash RH") 'NEW
              ' Extra bottom coils mirror the top: one coil holder or coil spring pair per segment
              ' beyond the first, with the same clutch rules.
              If BSParity > 1 Then
                 'Holder
                 'Support
                 'Balnces 1
                 strPartToCheck = "Coil Holder LH Btm Sash 1"
                 If strSeries = "Windquest Series" Then
                    strPartToCheck = "Coil Spring 2 Btm Sash LH"
                 End If
                 dblQuantity = 1
                 strOrientCheck = strCoil2
                 strClutch = "Coil Holder"
                 If strSeries = "Latitude Series" And Not strOrientCheck.Contains("T") Then
                    strClutch = "LH Clutch"
                 End If
                 AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strClutch, strOrientCheck, "Quantity", dblQuantity, "Part Type", "Balance", "-", "-", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
                 dblBottomBalHt = dblBottomBalHt + 1
                 iPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                 AddNewPartInstruction(iPart, "Component Part Name", "Balance Bottom Sash LH") 'NEW
                 AddNewPartInstruction(iPart, "Component Part Name 2", "Coil Spring Bottom Sash LH") 'NEW
                 strPartToCheck = "Coil Holder RH Btm Sash 1"
                 If strSeries = "Windquest Series" Then
                    strPartToCheck = "Coil Spring 2 Btm Sash RH"
                 End If
                 strClutch = "Coil Holder"
                 If strSeries = "Latitude Series" And Not strOrientCheck.Contains("T") Then
                    strClutch = "RH Clutch"
                 End If
                 AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strClutch, strOrientCheck, "Quantity", dblQuantity, "Part Type", "Balance", "-", "-", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
                 iPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                 AddNewPartInstruction(iPart, "Component Part Name", "Balance Bottom Sash RH") 'NEW
                 AddNewPartInstruction(iPart, "Component Part Name 2", "Coil Spring Bottom Sash RH") 'NEW
              End If
              If BSParity > 2 Then
                 'Holder
                 'Support
                 'Balances 2
                 strPartToCheck = "Coil Holder LH Btm Sash 2"
                 If strSeries = "Windquest Series" Then
                    strPartToCheck = "Coil Spring 3 Btm Sash LH"
                 End If
                 dblQuantity = 1
                 strOrientCheck = strCoil3
                 strClutch = "Coil Holder"
                 If strSeries = "Latitude Series" And Not strOrientCheck.Contains("T") Then
                    strClutch = "LH Clutch"
                 End If
                 AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strClutch, strOrientCheck, "Quantity", dblQuantity, "Part Type", "Balance", "-", "-", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
                 dblBottomBalHt = dblBottomBalHt + 1
                 iPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                 AddNewPartInstruction(iPart, "Component Part Name", "Balance Bottom Sash LH") 'NEW
                 AddNewPartInstruction(iPart, "Component Part Name 2", "Coil Spring Bottom Sash LH") 'NEW
                 strPartToCheck = "Coil Holder RH Btm Sash 2"
                 If strSeries = "Windquest Series" Then
                    strPartToCheck = "Coil Spring 3 Btm Sash RH"
                 End If
                 strClutch = "Coil Holder"
                 If strSeries = "Latitude Series" And Not strOrientCheck.Contains("T") Then
                    strClutch = "RH Clutch"
                 End If
                 AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strClutch, strOrientCheck, "Quantity", dblQuantity, "Part Type", "Balance", "-", "-", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
                 iPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                 AddNewPartInstruction(iPart, "Component Part Name", "Balance Bottom Sash RH") 'NEW
                 AddNewPartInstruction(iPart, "Component Part Name 2", "Coil Spring Bottom Sash RH") 'NEW
              End If
              If BSParity > 3 Then
                 'Holder
                 'Support
                 'Balances 3
                 strPartToCheck = "Coil Holder LH Btm Sash 3"
                 If strSeries = "Windquest Series" Then
                    strPartToCheck = "Coil Spring 4 Btm Sash LH"
                 End If
                 dblQuantity = 1
                 strOrientCheck = strCoil4
                 strClutch = "Coil Holder"
                 If strSeries = "Latitude Series" And Not strOrientCheck.Contains("T") Then
                    strClutch = "LH Clutch"
                 End If
                 AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strClutch, strOrientCheck, "Quantity", dblQuantity, "Part Type", "Balance", "-", "-", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
                 dblBottomBalHt = dblBottomBalHt + 1
                 iPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                 AddNewPartInstruction(iPart, "Component Part Name", "Balance Bottom Sash LH") 'NEW
                 AddNewPartInstruction(iPart, "Component Part Name 2", "Coil Spring Bottom Sash LH") 'NEW
                 strPartToCheck = "Coil Holder RH Btm Sash 3"
                 If strSeries = "Windquest Series" Then
                    strPartToCheck = "Coil Spring 4 Btm Sash RH"
                 End If
                 strClutch = "Coil Holder"
                 If strSeries = "Latitude Series" And Not strOrientCheck.Contains("T") Then
                    strClutch = "RH Clutch"
                 End If
                 AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strClutch, strOrientCheck, "Quantity", dblQuantity, "Part Type", "Balance", "-", "-", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
                 iPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                 AddNewPartInstruction(iPart, "Component Part Name", "Balance Bottom Sash RH") 'NEW
                 AddNewPartInstruction(iPart, "Component Part Name 2", "Coil Spring Bottom Sash RH") 'NEW
              End If
              'Balance Callout Instruction
              Dim oInstruction2 As New CommonLibrary.MultilevelBomInstruction("Bottom Balance Callout", strBalanceCallout)
              ' The Latitude and Windquest callout value rules are the same as for the top sash.
              Dim strBottomBalance As String = oInstruction2.Value 'NEW
              If strBalanceCallout.Length > 1 And strSeries = "Latitude Series" Then
                 ' Do Nothing NEW
              ElseIf strSeries = "Windquest Series" Then
                 ' BalanceParity 1 is Single Coil, 2 is Double...
                 If BSParity = 1 Then
                    oInstruction2.Value = strCoil1
                 ElseIf BSParity = 2 Then
                    oInstruction2.Value = strCoil1 & "/" & strCoil2
                 ElseIf BSParity = 3 Then
                    oInstruction2.Value = strCoil1 & "/" & strCoil2 & "/" & strCoil3
                 ElseIf BSParity = 4 Then
                    oInstruction2.Value = strCoil1 & "/" & strCoil2 & "/" & strCoil3 & "/" & strCoil4
                 End If
              End If
              oAssembly.Instructions.Add(oInstruction2)
              'Balance Location Req.
              Dim bSingleCoil As Integer = strBalanceCallout.Length
              If strSeries = "Latitude Series" And (strWindowProduct = "Double Hung" Or strWindowProduct = "Double Hung-Replacement : 3 1/4"" Frame") Then
                 ' Dim C applies when the lower sash of a split Latitude double hung reaches a
                 ' limit. For standard frames the limit is 37.890625 for reverse or cushion tilt
                 ' and 32.34375 for lattice or custom top-smaller; replacement frames use 42.375
                 ' and 38.224. Example: standard frame, reverse split, lower height 38 sets it.
                 If Not replacementFrame And ((bReverseOSM Or bCushionTilt) And dblBottomHeight >= 37.890625) Then
                    bDimCTooBig = True
                 ElseIf Not replacementFrame And ((bLatticeOSM Or (bCustomSplitOSM And dblTopHeight < dblBottomHeight)) And dblBottomHeight >= 32.34375) Then
                    bDimCTooBig = True
                 ElseIf replacementFrame And (bReverseOSM Or bCushionTilt) And dblBottomHeight >= 42.375 Then
                    bDimCTooBig = True
                 ElseIf replacementFrame And (bLatticeOSM Or (bCustomSplitOSM And dblTopHeight < dblBottomHeight)) And dblBottomHeight >= 38.224 Then
                    bDimCTooBig = True
                 End If
                 If Not bDimCTooBig Then
                    ' Branch order matters: the 35.5 by 59.5 size checks come first, then tall
                    ' unsplit windows, then the plain unsplit formula, then each split type.
                    If Not bGlassSplit And (dblWindowWidth = 35.5 And dblWindowHeight = 59.5) And bSingleCoil < 3 Then
                       strBottomBalanceLoc = 30.875
                    ElseIf Not bGlassSplit And (dblWindowWidth = 35.5 And dblWindowHeight = 59.5) And bSingleCoil < 5 Then
                       strBottomBalanceLoc = 32.625
                    ElseIf Not bGlassSplit And (dblWindowWidth = 35.5 And dblWindowHeight = 59.5) Then
                       strBottomBalanceLoc = 34.125
                    ElseIf Not replacementFrame And dblWindowHeight > 72 And Not bGlassSplit Then
                       strBottomBalanceLoc = 37.625
                    ElseIf Not replacementFrame And Not bGlassSplit Then
                       strBottomBalanceLoc = dblTopHeight + 3.875
                    ElseIf replacementFrame And dblWindowHeight > 72.5 And Not bGlassSplit Then
                       strBottomBalanceLoc = 37.5
                    ElseIf replacementFrame And Not bGlassSplit Then
                       strBottomBalanceLoc = dblTopHeight + 3.719
                    ElseIf Not replacementFrame And (bLatticeOSM Or (bCustomSplitOSM And dblTopHeight < dblBottomHeight)) Then
                       ' Standard frames with a lattice or custom top-smaller split take the lower
                       ' height plus 3.876, capped at 37.635. Example: lower height 35 gives
                       ' 38.876, which is capped to 37.635.
                       strBottomBalanceLoc = dblBottomHeight + 3.876
                       If CDbl(strBottomBalanceLoc) > 37.635 Then
                          strBottomBalanceLoc = 37.635
                       End If
                    ElseIf replacementFrame And (bLatticeOSM Or (bCustomSplitOSM And dblTopHeight < dblBottomHeight)) Then
                       ' Replacement frames with a lattice split use two thirds of the window
                       ' height plus 0.415, capped at 37.535. Example: height 60 gives 40.415 and
                       ' is capped.
                       strBottomBalanceLoc = dblWindowHeight / 3 * 2 + 0.415
                       If CDbl(strBottomBalanceLoc) > 37.535 Then
                          strBottomBalanceLoc = 37.535
                       End If
                    ElseIf Not replacementFrame And (bReverseOSM Or bCushionTilt) Then
                       strBottomBalanceLoc = dblBottomHeight + 3.876
                    ElseIf replacementFrame And (bReverseOSM Or bCushionTilt) Then
                       strBottomBalanceLoc = dblWindowHeight / 3 + 1.941
                    End If
                 ElseIf bDimCTooBig Then
                    ' Once Dim C is set, the location is the fixed limit for the frame type
                    ' instead of any formula.
                    If Not replacementFrame Then
                       strBottomBalanceLoc = 37.625
                    Else
                       strBottomBalanceLoc = 37.53125
                    End If
                 End If
              ElseIf strSeries = "Latitude Series" And strWindowProduct = "Single Hung" Then
                 ' bDimCLoc marks the unsplit 35.5 by 59.5 single hung, which gets the fixed
                 ' 32.125 only when Dim B is not set.
                 Dim bDimCLoc As Boolean = False
                 bDimCLoc = oWindow.Width = 35.5 And oWindow.Height = 59.5 And Not bGlassSplit
                 ' Dim B is set for unsplit windows taller than 74.5, or for any split window
                 ' whose lower sash exceeds 34.504, and it then fixes the location at 37.442.
                 If Not bDimBTooBig And dblWindowHeight > 74.5 And Not bGlassSplit Then
                    bDimBTooBig = True
                 End If
                 If (bGlassSplit Or bReverseOSM Or bCustomSplitOSM) And dblBottomHeight > 34.504 Then
                    bDimBTooBig = True
                 End If
                 If Not bDimCLoc And Not bDimBTooBig Then
                    ' Unsplit windows and custom splits use the upper height plus 2.875, for
                    ' example upper 30 gives 32.875. Lattice uses two thirds of the height less
                    ' 0.415, capped at 37.442. Reverse or cushion tilt uses a third of the height
                    ' plus 1.293.
                    If Not bGlassSplit Or bCustomSplitOSM Then
                       strBottomBalanceLoc = dblTopHeight + 2.875
                    ElseIf bLatticeOSM Then
                       strBottomBalanceLoc = dblWindowHeight / 3 * 2 - 0.415
                       If CDbl(strBottomBalanceLoc) > 37.442 Then
                          strBottomBalanceLoc = 37.442
                       End If
                    ElseIf bReverseOSM Or bCushionTilt Then
                       strBottomBalanceLoc = dblWindowHeight / 3 + 1.293
                    End If
                 ElseIf bDimBTooBig Then
                    strBottomBalanceLoc = 37.442
                 ElseIf bDimCLoc Then
                    strBottomBalanceLoc = 32.125
                 End If
              ElseIf strSeries = "Windquest Series" And strWindowProduct = "Double Hung" Then
                 ' Windquest double hung measures from the Lower Glass EndY: 1.0885 less, then
                 ' 1.22 less for each extra coil, up to three extras. Example: EndY 40 with three
                 ' coils gives 40 - 1.0885 - 2.44 = 36.4715.
                 For Each oSub As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.Glass)
                    If oSub.SubUnitName = "Lower Glass" Then
                       Dim bBottomOfWindow As Single = oSub.EndY
                       strBottomBalanceLoc = bBottomOfWindow - 1.0885
                       If BSParity >= 2 Then
                          strBottomBalanceLoc = CDbl(strBottomBalanceLoc) - 1.22
                          If BSParity >= 3 Then
                             strBottomBalanceLoc = CDbl(strBottomBalanceLoc) - 1.22
                             If BSParity >= 4 Then
                                strBottomBalanceLoc = CDbl(strBottomBalanceLoc) - 1.22
                             End If
                          End If
                       End If
                    End If
                 Next
              ElseIf strSeries = "Windquest Series" And strWindowProduct = "Single Hung" Then
                 ' A Windquest single hung over 78 high takes the Dim B fixed location 37.5625.
                 ' Otherwise it uses the Lower Glass EndY less 1.292 and 1.22 per extra coil, for
                 ' example EndY 40 with one coil gives 38.708.
                 bDimBTooBig = dblWindowHeight > 78
                 If Not bDimBTooBig Then
                    For Each oSub As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.Glass)
                       If oSub.SubUnitName = "Lower Glass" Then
                          Dim bBottomOfWindow As Single = oSub.EndY
                          strBottomBalanceLoc = bBottomOfWindow - 1.292
                          If BSParity >= 2 Then
                             strBottomBalanceLoc = CDbl(strBottomBalanceLoc) - 1.22
                             If BSParity >= 3 Then
                                strBottomBalanceLoc = CDbl(strBottomBalanceLoc) - 1.22
                                If BSParity >= 4 Then
                                   strBottomBalanceLoc = CDbl(strBottomBalanceLoc) - 1.22
                                End If
                             End If
                          End If
                       End If
                    Next
                 ElseIf bDimBTooBig Then
                    strBottomBalanceLoc = 37.5625
                 End If
              End If
              ' The decimal instruction's name carries the flag, as "Bottom Balance Location Dim
              ' B" or "... Dim C", while the fractional instruction keeps its plain name.
              Dim bTopBalLoc As String = "Bottom Balance Location"
              If bDimBTooBig Then
                 bTopBalLoc = bTopBalLoc & " Dim B"
              ElseIf bDimCTooBig Then
                 bTopBalLoc = bTopBalLoc & " Dim C"
              End If
              'Bottom Balance Location(Decimal)
              Dim oInstruction3 As New CommonLibrary.MultilevelBomInstruction(bTopBalLoc, strBottomBalanceLoc) 'NEW
              oAssembly.Instructions.Add(oInstruction3)
              'Bottom Balance Location (Fractional Inches)
              Dim oInstruction5 As New CommonLibrary.MultilevelBomInstruction("Bottom Balance Location (Fractional Inches)", strBottomBalanceLoc) 'NEW
              ' Rounded to the nearest sixteenth, like the top location.
              oInstruction5.Value = CommonLibrary.GeneralMath.ConvertDecimalToFraction(CSng(strBottomBalanceLoc), 0.0625, CommonLibrary.GeneralMath.RoundDirection.Nearest) & """" 'NEW
              oAssembly.Instructions.Add(oInstruction5)
              ' Only one Dimension instruction with value Yes is added, checked in B-then-C order.
              If bDimBTooBig Then
                 AddNewAssembyInstruction(oAssembly, "Dimension B", "Yes")
              ElseIf bDimCTooBig Then
                 AddNewAssembyInstruction(oAssembly, "Dimension C", "Yes")
              End If
           End If
        Next
        'End Sub Unit Cycling

        'Mounting Bracket Options
        If strSeries = "Latitude Series" And (strWindowProduct = "Double Hung" Or strWindowProduct = "Single Hung" Or strWindowProduct = "Double Hung-Replacement : 3 1/4"" Frame") Then
           ' Latitude brackets are named by exterior colour. Each window gets two, or four for the
           ' plain Double Hung product; the replacement double-hung product keeps two.
           strPartToCheck = "Mounting Bracket " & strExtColor
           dblQuantity = 2
           If strWindowProduct = "Double Hung" Then
              dblQuantity = 4
           End If
           AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strPartToCheck, "-", "Quantity", dblQuantity, "Color", strExtColor, "Part Type", "Mounting Bracket", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
           AddNewPartInstruction(oAssembly.Parts(oAssembly.Parts.Count - 1), "Component Part Name", "Mounting Bracket") 'NEW
           'Bal Covers
           Dim strProfColor As String = strExtColor
           ' Profile colour for covers: with an interior laminate it combines the exterior and
           ' interior colours, writing Beige in place of a White exterior. Example: exterior White
           ' with interior White Laminate gives "Beige/White Laminate", which the next test turns
           ' back into "White".
           If strIntFinish = "Interior Laminate" Then
              If strExtColor = "White" Then
                 strProfColor = "Beige/" & strIntColor
              Else
                 strProfColor = strProfColor & "/" & strIntColor
              End If
           End If
           If strProfColor = "Beige/White Laminate" Then
              strProfColor = "White"
           End If
           ' Covers are added when the Balance Cover answer is Yes (or the Component Part answer
           ' forced it to Yes), and for double-hung variants also whenever the interior finish is
           ' laminate.
           If ((strWindowProduct = "Double Hung" Or strWindowProduct = "Single Hung" Or strWindowProduct = "Double Hung-Replacement : 3 1/4"" Frame") And strBalCover = "Yes") Or ((strWindowProduct = "Double Hung" Or strWindowProduct = "Double Hung-Replacement : 3 1/4"" Frame") And strIntFinish = "Interior Laminate") Then
              strPartToCheck = "Balance Cover"
              If strWindowProduct = "Double Hung" Or strWindowProduct = "Double Hung-Replacement : 3 1/4"" Frame" Then
                 ' Cut length is the upper height plus an offset chosen by frame and split type.
                 ' The first test excludes only lattice and reverse splits, so custom splits
                 ' without reverse land there too. Example: standard frame, no split, upper 28
                 ' gives 29.375.
                 If Not replacementFrame And Not bLatticeOSM And Not bReverseOSM Then
                    dblPartEqually = dblTopHeight + 1.375
                 ElseIf Not replacementFrame And (bLatticeOSM Or (bCustomSplitOSM And dblTopHeight < dblBottomHeight)) Then
                    dblPartEqually = dblTopHeight + 1.390625
                 ElseIf Not replacementFrame And (bReverseOSM Or bCushionTilt) Then
                    dblPartEqually = dblTopHeight + 1.359375
                 ElseIf replacementFrame And Not bLatticeOSM And Not bReverseOSM Then
                    dblPartEqually = dblTopHeight + 2.40625
                 ElseIf replacementFrame And (bLatticeOSM Or (bCustomSplitOSM And dblTopHeight < dblBottomHeight)) Then
                    dblPartEqually = dblTopHeight + 1.421875
                 ElseIf replacementFrame And (bReverseOSM Or bCushionTilt) Then
                    dblPartEqually = dblTopHeight + 1.4375
                 End If
              ElseIf strWindowProduct = "Single Hung" Then
                 ' Single hung offsets are 2.0625 unless lattice or reverse, 1.9375 for lattice
                 ' and 2.8125 for reverse. Example: unsplit, upper 30 gives 32.0625.
                 If Not bLatticeOSM And Not bReverseOSM Then
                    dblPartEqually = dblTopHeight + 2.0625
                 ElseIf bLatticeOSM Or (bCustomSplitOSM And dblTopHeight < dblBottomHeight) Then
                    dblPartEqually = dblTopHeight + 1.9375
                 ElseIf bReverseOSM Or bCushionTilt Then
                    dblPartEqually = dblTopHeight + 2.8125
                 End If
              End If
              ' Profile and length are looked up under the bare name "Balance Cover", before the
              ' colour is appended to the part name.
              strPartProfile = GetPartProfile(oWindow, strPartLookup, strPartToCheck, oAssembly.Name)
              strPartLength = GetPartLength(oWindow, strPartLookup, strPartToCheck, oAssembly.Name)
              strPartToCheck = strPartToCheck & " " & strProfColor
              dblQuantity = 1
              AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strPartToCheck, "-", "Quantity", dblQuantity, "Part Length", strPartLength, "Profile", strPartProfile, "Cut Length", dblPartEqually, "Color", strExtColor, "Part Type", "Balance Cover", String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty)
              'Interior Color
              Dim iPart As CommonLibrary.MultilevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
              ' Interior Color is recorded only when an interior colour was answered and the
              ' cover's resolved ID ends in 0C, 0D, 0L or 0W.
              If strIntColor <> "" And (iPart.ID.EndsWith("0C") Or iPart.ID.EndsWith("0D") Or iPart.ID.EndsWith("0L") Or iPart.ID.EndsWith("0W")) Then
                 AddNewPartInstruction(iPart, "Interior Color", strIntColor)
              End If
              ' A Beige colour instruction becomes White for White Ash Laminate interiors when the
              ' part ID ends in 3.
              If Not iPart.Instructions.Item("Color") Is Nothing Then
                 If iPart.Instructions.Item("Color").Value = "Beige" Then
                    If strIntColor = "White Ash Laminate" And iPart.ID.EndsWith("3") Then
                       iPart.Instructions.Item("Color").Value = "White"
                    End If
                 End If
              End If
              'End of Color
              AddNewPartInstruction(iPart, "Component Part Name", "Balance Cover") 'NEW
              ' CalculatePartValue runs only when the Part Length, Cut Length and Quantity
              ' instructions are all present on the part; otherwise Value is left as it is.
              If Not iPart.Instructions.Item("Part Length") Is Nothing And Not iPart.Instructions.Item("Cut Length") Is Nothing And Not iPart.Instructions.Item("Quantity") Is Nothing Then
                 iPart.Value = CalculatePartValue(iPart)
              End If
              ' One BOM row becomes a left/right pair. The first part is relabelled Left, and a
              ' second part with the same ID, value and instructions is added as Right, so each
              ' side carries quantity 1.
              iPart.Description = "Balance Cover Left " & strProfColor
              Dim ipart2 As New CommonLibrary.MultilevelBomPart
              ipart2.Description = "Balance Cover Right " & strProfColor
              ipart2.Value = iPart.Value
              ipart2.ID = iPart.ID
              For Each oInstruction As CommonLibrary.MultilevelBomInstruction In iPart.Instructions
                 ipart2.Instructions.Add(oInstruction)
              Next
              oAssembly.Parts.Add(ipart2)
           End If
           ' Latitude double-hung sash stops apply only without a reverse split or cushion tilt,
           ' and only to windows taller than 59.5. Both frame types share that height limit.
           If (strWindowProduct = "Double Hung" Or strWindowProduct = "Double Hung-Replacement : 3 1/4"" Frame") And Not bReverseOSM And Not bCushionTilt Then
              If (Not replacementFrame And dblWindowHeight > 59.5) Or (replacementFrame And dblWindowHeight > 59.5) Then
                 ' When both OSM heights exceed their limits, the cut length is the lower height
                 ' less 27.125 (standard) or 25.71875 (replacement), never below 3.125. Example:
                 ' lower 32 gives 4.875, and lower 29 gives 1.875, which is raised to 3.125. All
                 ' other cases take 3.125 directly.
                 If Not replacementFrame And dblTopSashOSMHeight > 28.96875 And dblBottomSashOSMHeight > 29.5 Then
                    dblPartEqually = dblBottomHeight - 27.125
                    If dblPartEqually <= 3.125 Then
                       dblPartEqually = 3.125
                    End If
                 ElseIf replacementFrame And dblTopSashOSMHeight > 27.5 And dblBottomSashOSMHeight > 28.03125 Then
                    dblPartEqually = dblBottomHeight - 25.71875
                    If dblPartEqually <= 3.125 Then
                       dblPartEqually = 3.125
                    End If
                 Else
                    dblPartEqually = 3.125
                 End If
                 strPartToCheck = "Sash Stop"
                 ' As with covers, the lookups use the bare name, and the exterior colour is
                 ' appended only afterwards.
                 strPartProfile = GetPartProfile(oWindow, strPartLookup, strPartToCheck, oAssembly.Name)
                 strPartLength = GetPartLength(oWindow, strPartLookup, strPartToCheck, oAssembly.Name)
                 strPartToCheck = strPartToCheck & " " & strExtColor
                 dblQuantity = 1
                 AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strPartToCheck, "-", "Quantity", dblQuantity, "Part Length", strPartLength, "Profile", strPartProfile, "Cut Length", dblPartEqually, "Color", strExtColor, "Part Type", "Sash Stop", String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty)
                 Dim iPart As CommonLibrary.MultilevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                 AddNewPartInstruction(iPart, "Component Part Name", "Sash Stops") 'NEW
                 If Not iPart.Instructions.Item("Part Length") Is Nothing And Not iPart.Instructions.Item("Cut Length") Is Nothing And Not iPart.Instructions.Item("Quantity") Is Nothing Then
                    iPart.Value = CalculatePartValue(iPart)
                 End If
                 iPart.Description = "Sash Stop Left " & strExtColor
                 Dim ipart2 As New CommonLibrary.MultilevelBomPart
                 ipart2.Description = "Sash Stop Right " & strExtColor
                 ipart2.Value = iPart.Value
                 ipart2.ID = iPart.ID
                 For Each oInstruction As CommonLibrary.MultilevelBomInstruction In iPart.Instructions
                    ipart2.Instructions.Add(oInstruction)
                 Next
                 oAssembly.Parts.Add(ipart2)
              End If
           End If
           'Windquest
        ElseIf strSeries = "Windquest Series" And (strWindowProduct = "Double Hung" Or strWindowProduct = "Single Hung") Then
           'Coil Supports
           'Support Bottom
           strPartToCheck = "Coil Support Single"
           ' The Windquest bottom coil support is sized by the bottom coil count: 2, 3 and 4 give
           ' Double, Triple and Quad, and any other count gives Single.
           If dblBottomBalHt = 2 Then
              strPartToCheck = "Coil Support Double"
           ElseIf dblBottomBalHt = 3 Then
              strPartToCheck = "Coil Support Triple"
           ElseIf dblBottomBalHt = 4 Then
              strPartToCheck = "Coil Support Quad"
           End If
           dblQuantity = 2
           ' Two supports per sash, or one when the Component Part answer names a single side by
           ' containing LH or RH.
           If strAddNew.Contains("LH") Or strAddNew.Contains("RH") Then
              dblQuantity = 1
           End If
           AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strPartToCheck, "-", "Quantity", dblQuantity, "Part Type", "Coil Support", "", "", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
           Dim iPart As CommonLibrary.MultilevelBomPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
           ' The description is overwritten so the support shows which sash it belongs to.
           iPart.Description = strPartToCheck & " Bottom Sash"
           AddNewPartInstruction(iPart, "Component Part Name", "Single Coil Support Bottom Sash") 'NEW
           AddNewPartInstruction(iPart, "Component Part Name 2", "Balance Bottom Sash LH") 'NEW
           AddNewPartInstruction(iPart, "Component Part Name 3", "Balance Bottom Sash RH") 'NEW
           If strWindowProduct = "Double Hung" Then
              'Support Top
              strPartToCheck = "Coil Support Single"
              ' Single hung has no top balances, so the top support is added only for double hung,
              ' sized by dblTopBalHt.
              If dblTopBalHt = 2 Then
                 strPartToCheck = "Coil Support Double"
              ElseIf dblTopBalHt = 3 Then
                 strPartToCheck = "Coil Support Triple"
              ElseIf dblTopBalHt = 4 Then
                 strPartToCheck = "Coil Support Quad"
              End If
              dblQuantity = 2
              If strAddNew.Contains("LH") Or strAddNew.Contains("RH") Then
                 dblQuantity = 1
              End If
              AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strPartToCheck, "-", "Quantity", dblQuantity, "Part Type", "Coil Support", "-", "-", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
              iPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
              iPart.Description = strPartToCheck & " Top Sash"
              AddNewPartInstruction(iPart, "Component Part Name", "Single Coil Support Top Sash") 'NEW
              AddNewPartInstruction(iPart, "Component Part Name 2", "Balance Top Sash LH") 'NEW
              AddNewPartInstruction(iPart, "Component Part Name 3", "Balance Top Sash RH") 'NEW
           End If
           ' Side sash stops go on every Windquest double hung and on arched single hung windows;
           ' non-arched single hung skips them.
           If Not (strWindowProduct = "Single Hung" And oWindow.Shape <> WindowTypes.Arch) Then
              'Sash Stop Options
              strPartToCheck = "Sash Stop Side"
              strPartProfile = GetPartProfile(oWindow, strPartLookup, strPartToCheck, oAssembly.Name)
              strPartLength = GetPartLength(oWindow, strPartLookup, strPartToCheck, oAssembly.Name)
              If strWindowProduct = "Double Hung" Then
                 ' The double-hung cut length comes from the group 213 attribute keyed by the
                 ' bottom coil count as text. A non-numeric result leaves the cut length at 0.
                 Dim strLookup As String = CommonConstants.PK_LookupAttribute(oWindow, "213", strParentID, strPartToCheck, CStr(dblBottomBalHt))
                 If IsNumeric(strLookup) Then
                    dblPartEqually = CSng(strLookup)
                 End If
              ElseIf strWindowProduct = "Single Hung" And oWindow.Shape = WindowTypes.Arch Then
                 ' Arched single hung windows up to 78 high use fixed lengths: 3.25 for one or two
                 ' coils, 4.5 for three, and 5.75 otherwise.
                 If oWindow.Height <= 78 Then
                    If dblBottomBalHt = 1 Then
                       dblPartEqually = 3.25
                    ElseIf dblBottomBalHt = 2 Then
                       dblPartEqually = 3.25
                    ElseIf dblBottomBalHt = 3 Then
                       dblPartEqually = 4.5
                    Else
                       dblPartEqually = 5.75
                    End If
                 Else
                    Dim dblBottomOfWindow As Single = 0
                    For Each oSub As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.Glass)
                       If oSub.SubUnitName = "Lower Glass" Then
                          dblBottomOfWindow = oSub.EndY
                       End If
                    Next
                    ' Taller arched single hung windows measure from the Lower Glass EndY: 35.75
                    ' less for one or two coils, 34.5 less for three, and 33.25 less otherwise.
                    ' Example: EndY 40 with three coils gives 5.5.
                    If dblBottomBalHt = 1 Then
                       dblPartEqually = dblBottomOfWindow - 35.75
                    ElseIf dblBottomBalHt = 2 Then
                       dblPartEqually = dblBottomOfWindow - 35.75
                    ElseIf dblBottomBalHt = 3 Then
                       dblPartEqually = dblBottomOfWindow - 34.5
                    Else
                       dblPartEqually = dblBottomOfWindow - 33.25
                    End If
                 End If
              End If
              ' The colour is appended only after the lookups, so the profile and length stay tied
              ' to the base name.
              strPartToCheck = strPartToCheck & " " & strExtColor
              dblQuantity = 1
              AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strPartToCheck, "-", "Quantity", dblQuantity, "Part Length", strPartLength, "Profile", strPartProfile, "Cut Length", dblPartEqually, "Color", strExtColor, "Part Type", "Sash Stop", String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty)
              iPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
              AddNewPartInstruction(iPart, "Component Part Name", "Sash Stop") 'NEW
              If Not iPart.Instructions.Item("Part Length") Is Nothing And Not iPart.Instructions.Item("Cut Length") Is Nothing And Not iPart.Instructions.Item("Quantity") Is Nothing Then
                 iPart.Value = CalculatePartValue(iPart)
              End If
              ' Same left/right pairing as the balance covers: the looked-up part becomes Left,
              ' and a copy with the same ID, value and instructions becomes Right.
              iPart.Description = "Sash Stop Left " & strExtColor
              Dim ipart2 As New CommonLibrary.MultilevelBomPart
              ipart2.Description = "Sash Stop Right " & strExtColor
              ipart2.Value = iPart.Value
              ipart2.ID = iPart.ID
              For Each oInstruction As CommonLibrary.MultilevelBomInstruction In iPart.Instructions
                 ipart2.Instructions.Add(oInstruction)
              Next
              oAssembly.Parts.Add(ipart2)
           End If
           If strWindowProduct = "Double Hung" Then
              ' Double hung windows over 72 high also get a top sash stop pair cut to 4. It reuses
              ' the profile and part length looked up for Sash Stop Side.
              If dblWindowHeight > 72 Then
                 'Part
                 dblPartEqually = 4
                 strPartToCheck = "Sash Stop Top Left " & strExtColor
                 dblQuantity = 1
                 AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strPartToCheck, "-", "Quantity", dblQuantity, "Part Length", strPartLength, "Profile", strPartProfile, "Cut Length", dblPartEqually, "Color", strExtColor, "Part Type", "Sash Stop", String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty)
                 iPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
                 AddNewPartInstruction(iPart, "Component Part Name", "Sash Stop") 'NEW
                 If Not iPart.Instructions.Item("Part Length") Is Nothing And Not iPart.Instructions.Item("Cut Length") Is Nothing And Not iPart.Instructions.Item("Quantity") Is Nothing Then
                    iPart.Value = CalculatePartValue(iPart)
                 End If
                 Dim ipart2 As New CommonLibrary.MultilevelBomPart
                 ipart2.Description = "Sash Stop Top Right " & strExtColor
                 ipart2.Value = iPart.Value
                 ipart2.ID = iPart.ID
                 For Each oInstruction As CommonLibrary.MultilevelBomInstruction In iPart.Instructions
                    ipart2.Instructions.Add(oInstruction)
                 Next
                 oAssembly.Parts.Add(ipart2)
              End If
           End If
           If strWindowProduct = "Single Hung" And oWindow.Shape = WindowTypes.Arch Then
              strPartToCheck = "Sash Stop Head"
              strPartProfile = GetPartProfile(oWindow, strPartLookup, strPartToCheck, oAssembly.Name)
              strPartLength = GetPartLength(oWindow, strPartLookup, strPartToCheck, oAssembly.Name)
              ' The head stop length is the window width plus the group 213 value under the key
              ' "BoxWidth,". That lookup must return numeric text, since CSng fails on anything
              ' else.
              Dim strBalance As String = CommonConstants.PK_LookupAttribute(oWindow, "213", strParentID, strPartToCheck, "BoxWidth,")
              dblPartEqually = dblWindowWidth + CSng(strBalance)
              strPartToCheck = strPartToCheck & " " & strExtColor
              dblQuantity = 1
              AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strPartToCheck, "-", "Quantity", dblQuantity, "Part Length", strPartLength, "Profile", strPartProfile, "Cut Length", dblPartEqually, "Color", strExtColor, "Part Type", "Sash Stop", String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty)
              iPart = oAssembly.Parts(oAssembly.Parts.Count - 1)
              AddNewPartInstruction(iPart, "Component Part Name", "Sash Stop") 'NEW
              If Not iPart.Instructions.Item("Part Length") Is Nothing And Not iPart.Instructions.Item("Cut Length") Is Nothing And Not iPart.Instructions.Item("Quantity") Is Nothing Then
                 iPart.Value = CalculatePartValue(iPart)
              End If
           End If
           ' Locking shoes are two per sash, so four for double hung and two for single hung,
           ' dropping to one when the Component Part answer names a side.
           dblQuantity = 2
           If strWindowProduct = "Double Hung" Then
              dblQuantity = 4
           End If
           If strAddNew.Contains("LH") Or strAddNew.Contains("RH") Then
              dblQuantity = 1
           End If
           strPartToCheck = "Side Locking Shoe"
           AddPartsAndInstructions(oWindow, oMlb, oAssembly, strGroupID, strPartToCheck, dblQuantity, strParentID, strPartToCheck, "-", "Quantity", dblQuantity, "Part Type", "Locking Shoe", "-", "-", "-", "-", "-", "-", "", "", "", "", "", "", "", "", "", "")
           ' The shoe is tagged with all four balance component names, top and bottom, whichever
           ' product it belongs to.
           AddNewPartInstruction(oAssembly.Parts(oAssembly.Parts.Count - 1), "Component Part Name", "Side Locking Shoe") 'NEW
           AddNewPartInstruction(oAssembly.Parts(oAssembly.Parts.Count - 1), "Component Part Name 2", "Balance Top Sash LH") 'NEW
           AddNewPartInstruction(oAssembly.Parts(oAssembly.Parts.Count - 1), "Component Part Name 3", "Balance Top Sash RH") 'NEW
           AddNewPartInstruction(oAssembly.Parts(oAssembly.Parts.Count - 1), "Component Part Name 4", "Balance Bottom Sash LH") 'NEW
           AddNewPartInstruction(oAssembly.Parts(oAssembly.Parts.Count - 1), "Component Part Name 5", "Balance Bottom Sash RH") 'NEW
        End If
     End If

     'End of New Windquest Coil Spring Balnces

     ' End of Windquest Series
  End Sub

#End Region 'Add New Jamb Liner Parts


End Class 'BillOfMaterials_Frame_Sash
