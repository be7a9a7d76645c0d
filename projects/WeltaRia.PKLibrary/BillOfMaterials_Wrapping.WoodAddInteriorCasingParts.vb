Imports TormeVex



Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

#Region "Add Interior Casing"

  ''' <summary>
  ''' Builds the interior casing for a whole sub-mulled group in one pass and adds one multilevel
  ''' BOM to common. It runs only for the group's first window, skips the Vivante series, and adds
  ''' nothing when the group yields no parts.
  ''' </summary>
  Private Sub WoodAddInteriorCasingParts(ByVal common As AVSACommon)
    'See if the window in this sub-mulled group has already been costed. If so, don't do it again b/c all windows in the group are costed at once
    Dim sgmg As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(common.Windows(0))
    ' Only the first window of the group continues, so the group is costed once however many of
    ' its windows call this.
    If Not (sgmg.WIDs.Item(0) Is common.Windows(0)) Then Exit Sub

    If common.Windows(0).SeriesName = "Vivante Windows and Doors" Then
      Exit Sub
    End If
    Dim WrappingInfo As WeltaRia.VSAWrapping = common.Windows(0).ParentWrapping

    'Locate the grid unit size and width of wrapping elements
    Dim strInteriorCasingWCUnit As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(WrappingInfo, "Casing-Jambs-Trim", "Interior Casing/Accessories", True, "")
    ' The back-end value "Custom" is renamed so it matches the custom width branch below and the
    ' "Custom Interior Casing" case in the profile lookup.
    If strInteriorCasingWCUnit = "Custom" Then strInteriorCasingWCUnit = "Custom Interior Casing"
    Dim strCustomProfileNumber As String = GetQuestionCurrentStringValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Custom Interior Casing Profile#", True).ToUpper
    Dim strDisplayUnit As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Display Unit", True, "")
    Dim strStoolUsed As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Stool Prep", True, "")
    Dim strOnlyUseRadiusPieces As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories Radius Piece Only", True, "")

    Dim WoodSeries As String = common.Windows(0).SeriesName.ToString

    '   PUT SPECIES-FINISH, COLOR NAMES IN VARIABLES
    Dim strColor As String, strFinish As String, strSpecies As String
    Dim colorinfo As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(common.Windows(0), "Interior Casing/Accessories", "Interior", True)
    strColor = colorinfo.ColorFinish
    strFinish = colorinfo.Finish
    strSpecies = colorinfo.Species

    'Get the width of the trim
    Dim WidthSng As Single = 0
    If strInteriorCasingWCUnit = "Custom Interior Casing" Then
      'Get the value from the question group
      Dim QGTemp As QuestionGroup = common.Windows(0).ParentWrapping.QuestionGroups.Item("Casing-Jambs-Trim")
      If Not QGTemp Is Nothing Then
        Dim Q1 As Question = QGTemp.Questions.Item("Custom Interior Casing Profile#")
        If Not Q1 Is Nothing Then
          If Q1.Visible AndAlso Q1.CurrentStringValue.Length > 0 Then
            Dim Q2 As Question = QGTemp.Questions.Item("Custom Interior Casing Profile Width")
            If Not Q2 Is Nothing Then
              ' A custom width is taken only when the profile number is visible and filled in and
              ' the width is positive. Otherwise the width stays 0.
              If Q2.CurrentFloatValue <> 0 AndAlso Q2.CurrentFloatValue > 0 Then
                WidthSng = Q2.CurrentFloatValue
              End If
            End If
          End If
        End If
      End If
    Else
      'Get the value from the resmap
      Dim strWidth As String = PK_LookupAttribute(common.Windows(0), "274", strInteriorCasingWCUnit, "Width", "-")
      ' A lookup result that is not numeric leaves the width at 0, and every width setting below
      ' then starts at 0.
      If IsNumeric(strWidth) Then WidthSng = strWidth
    End If

    'Find the windows at the top of this mulled group and the windows at the bottom of the mulled group
    Dim TopYSng As Single = 0
    Dim BottomYSng As Single = 0
    For Each oWindow As AWindow In sgmg.WIDs
      ' The first window seeds both extremes so the starting 0 never wins. TopYSng ends as the
      ' smallest startY and BottomYSng as the largest endY.
      If oWindow Is sgmg.WIDs.Item(0) OrElse oWindow.startY < TopYSng Then TopYSng = oWindow.startY
      If oWindow Is sgmg.WIDs.Item(0) OrElse oWindow.endY > BottomYSng Then BottomYSng = oWindow.endY
    Next
    Dim TopWLst As New WindowList
    Dim BottomWLst As New WindowList
    For Each oWindow As AWindow In sgmg.WIDs
      ' The comparison uses a tolerance, and every window sharing the extreme value goes into the
      ' list, so one row can hold several windows.
      If SinglesAreEqual(oWindow.startY, TopYSng) Then TopWLst.Add(oWindow)
      If SinglesAreEqual(oWindow.endY, BottomYSng) Then BottomWLst.Add(oWindow)
    Next

    Dim bDontAddHorzTrimBelowMainFlr As Boolean = False
    ' When only radius pieces are wanted, every non-radius segment is skipped in the main loop
    ' below.
    If strOnlyUseRadiusPieces.Contains("Yes") Then
      bDontAddHorzTrimBelowMainFlr = True
    End If

    'Create a multilevel bom that contains the interior casing/accessories instructions and add it to the common.mlb coll below
    Dim MultilevelBom As New TormeVex.MultilevelBom("Interior Casing/Accessories", 1)

    'Get a list of the geometry segments and their WL's and WL's CW
    Dim MilenixAdvWrapInfo As CSSharedFunctions.MilenixAdvancedWrappingInfo = CSSharedFunctions.GetMilenixAdvancedWrappingInfo(sgmg.WIDs)
    Dim oSegs() As CompSegment = MilenixAdvWrapInfo.oSegs
    Dim oSegsWLs As List(Of WindowList) = MilenixAdvWrapInfo.oSegsWindowLists
    Dim oSegsWLsCW As List(Of WindowList) = MilenixAdvWrapInfo.oSegsWindowListsCW

    ' With no segments, nothing is added to common.
    If oSegs Is Nothing Then Exit Sub

    '   LOAD LOCATIONS INTO A LOCS COLL
    Dim sLocs As New List(Of String)
    For k As Integer = 0 To oSegs.Length - 1
      sLocs.Add(oSegs(k).Orientation.ToString)
    Next

    'Load orientations
    '   LOAD ORIENTATIONS INTO AN ORNS COLL
    Dim sOrns As New List(Of String)
    For k As Integer = 0 To oSegs.Length - 1
      Dim strOrn As String = "Diagonal"
      ' The radius test comes before the straight tests, so a radius segment is never Horizontal
      ' or Vertical. A segment that is neither level nor plumb counts as Diagonal.
      If oSegs(k).ISRadius > 0 Then
        strOrn = "Radius"
      ElseIf SinglesAreEqual(oSegs(k).StartPoint.Y, oSegs(k).EndPoint.Y) Then
        strOrn = "Horizontal"
      ElseIf SinglesAreEqual(oSegs(k).StartPoint.X, oSegs(k).EndPoint.X) Then
        strOrn = "Vertical"
      End If
      sOrns.Add(strOrn)
    Next

    ' A sill becomes Bottom-Most when it borders a window in TopWLst, the smallest startY. A head
    ' becomes Top-Most when it borders a window in BottomWLst, the largest endY. Sides are "Side",
    ' and other orientations stay "".
    Dim sLevSpan As New List(Of String)
    For k As Integer = 0 To oSegs.Length - 1
      Dim strLevelSpan As String = ""
      Select Case oSegs(k).Orientation
        Case Orientation.Sill
          strLevelSpan = "Bottom"
          'Check whether it's the bottom-most level
          For Each oWindow As AWindow In oSegsWLs(k)
            For Each oWindow1 As AWindow In TopWLst
              If oWindow Is oWindow1 Then strLevelSpan = "Bottom-Most" : Exit For
            Next
            If strLevelSpan = "Bottom-Most" Then Exit For
          Next
        Case Orientation.LeftSide
          strLevelSpan = "Side"
        Case Orientation.Head
          strLevelSpan = "Top"
          'Check whether it's the top-most level
          For Each oWindow As AWindow In oSegsWLs(k)
            For Each oWindow1 As AWindow In BottomWLst
              If oWindow Is oWindow1 Then strLevelSpan = "Top-Most" : Exit For
            Next
            If strLevelSpan = "Top-Most" Then Exit For
          Next
        Case Orientation.RightSide
          strLevelSpan = "Side"
      End Select
      sLevSpan.Add(strLevelSpan)
    Next

    'Determine if there are any steps between windows
    Dim sSteps As New List(Of String)
    ' Every entry is pre-filled so the step loop can tag neighbouring segments by index, ahead of
    ' or behind the current one.
    For k As Integer = 0 To oSegs.Length - 1   'add code to set every member of list to "" b/c we haven't added the step values yet
      sSteps.Add("")
    Next

    For k As Integer = 0 To oSegs.Length - 1
      'If it's a horizontal segment, then it separates the element from the ones above and below
      If sLocs(k) = "Head" AndAlso sOrns(k) = "Horizontal" AndAlso oSegs(k).CompLength = 0.125 AndAlso oSegsWLsCW(k).Count = 1 Then
        Dim oSegWindow As AWindow = oSegsWLsCW(k).Item(0)
        If oSegWindow.SeriesName = "Heritage Series" AndAlso oSegWindow.Shape = WindowTypes.Door AndAlso CSSharedFunctions.CC_IsExteriorDoor(oSegWindow) Then
          'Check to see whether there is a step between the left side and the sill
          If CSSharedFunctions.GetQuestionCurrentBackEndValue(oSegWindow, "Unit", "Operation", True, "") = "Inswing" Then
            ' Neighbours are found here without the window lists, unlike the main loop, which
            ' passes oSegsWLs.
            Dim nLeftSideSegIndex As Integer = CSSharedFunctions.GetPrevSegIndex(k, oSegs, Nothing)
            Dim nRightSideSegIndex As Integer = CSSharedFunctions.GetNextSegIndex(k, oSegs, Nothing)
            If sLocs.Item(nLeftSideSegIndex) = "LeftSide" And sOrns.Item(nLeftSideSegIndex) = "Vertical" And (sLocs.Item(nRightSideSegIndex) = "LeftSide" Or sLocs.Item(nRightSideSegIndex) = "Head") Then
              sSteps.Item(k) = "Left-Step"
              sSteps.Item(nLeftSideSegIndex) = "Left-Bottom"
              sSteps.Item(nRightSideSegIndex) = "Left-Top"
            ElseIf sLocs(nRightSideSegIndex) = "RightSide" And sOrns(nRightSideSegIndex) = "Vertical" And (sLocs(nLeftSideSegIndex) = "RightSide" Or sLocs(nLeftSideSegIndex) = "Head") Then
              sSteps(k) = "Right-Step"
              ' If an earlier left step already tagged this segment Left-Top, both tags are kept
              ' as Left-Right-Top.
              If sSteps(nLeftSideSegIndex) = "Left-Top" Then
                sSteps(nLeftSideSegIndex) = "Left-Right-Top"
              Else
                sSteps(nLeftSideSegIndex) = "Right-Top"
              End If
              sSteps(nRightSideSegIndex) = "Right-Bottom"
            End If
          End If
        End If
      End If
    Next

    'Determine if the segment is adjacent to an element that's set back
    Dim sAdjToSetBack As New List(Of String)
    For k As Integer = 0 To oSegs.Length - 1
      sAdjToSetBack.Add("")
    Next
    'Create a collection of the exterior doors (w/o a sill) and windows with floor sills (no sills) 
    Dim oSetbacksWLst As New WindowList
    Dim oStoolsWLst As New WindowList
    For Each oWindow As AWindow In sgmg.WIDs
      ' Doors and windows with floor sills are the set-back units. Stool units are the other
      ' windows in TopWLst, and only when Stool Prep is "Yes".
      If CSSharedFunctions.CC_IsDoor(oWindow) Or CSSharedFunctions.CC_IsWindowWithFloorSill(oWindow) Then
        oSetbacksWLst.Add(oWindow)
      ElseIf strStoolUsed = "Yes" And TopWLst.Contains(oWindow) Then
        oStoolsWLst.Add(oWindow)
      End If
    Next

    'Determine the location, orientation, levels, predecessors and successors
    Dim oBomInstructions As TormeVex.MultilevelBomInstructionList = New TormeVex.MultilevelBomInstructionList
    For nSegIndex As Integer = 0 To oSegs.Length - 1
      Dim CurSeg As CompSegment = oSegs(nSegIndex)
      Dim CurSegSgmg As WindowList = oSegsWLs(nSegIndex)
      Dim CurSegSgmgCW As WindowList = oSegsWLsCW(nSegIndex)
      Dim strLevSpanCur As String = sLevSpan(nSegIndex)
      Dim strLocCur As String = sLocs(nSegIndex)
      Dim strOrnCur As String = sOrns(nSegIndex)
      Dim strStepCur As String = sSteps(nSegIndex)
      Dim strAdjToSB As String = sAdjToSetBack(nSegIndex)
      Dim bIsRadius As Boolean = oSegs(nSegIndex).ISRadius > 0

      Dim bDoorInCurSegSgmg As Boolean = False
      For Each oWindow As AWindow In CurSegSgmg
        If oSetbacksWLst.Contains(oWindow) Then bDoorInCurSegSgmg = True : Exit For
      Next

      Dim bStoolInCurSegSgmg As Boolean = False
      For Each oWindow As AWindow In CurSegSgmg
        If oStoolsWLst.Contains(oWindow) Then bStoolInCurSegSgmg = True : Exit For
      Next

      Dim KeepingGoing As Object = True
      ' A segment with no bordering window on either list gets no trim.
      If CurSegSgmg.Count = 0 Or CurSegSgmgCW.Count = 0 Then KeepingGoing = False
      ' Only the step segments themselves contain "Step", so their Left-/Right- Top and Bottom
      ' neighbours still get trim.
      If sSteps.Item(nSegIndex).Contains("Step") Then KeepingGoing = False
      'If trim (below) the main flr is only added to every other window then don't add horz trim (below) the upper flr
      If bDontAddHorzTrimBelowMainFlr And Not bIsRadius Then KeepingGoing = False
      ' And binds tighter than Or. A sill next to a door or floor-sill window is always skipped,
      ' while a stool sill is skipped unless Display Unit is "Wall Display".
      If strLocCur = "Sill" And (bDoorInCurSegSgmg Or bStoolInCurSegSgmg And Not strDisplayUnit = "Wall Display") Then KeepingGoing = False

      If CBool(KeepingGoing) Then

        'Get the previous and next locs, orns, LevelSpans
        Dim nPrevSegIndex As Integer = CSSharedFunctions.GetPrevSegIndex(nSegIndex, oSegs, oSegsWLs)
        Dim oPrevSeg As CompSegment = oSegs(nPrevSegIndex)
        Dim oPrevSegSgmg As WindowList = oSegsWLs(nPrevSegIndex)
        Dim oPrevSegSgmgCW As WindowList = oSegsWLsCW(nPrevSegIndex)
        Dim strLevSpanPred As String = sLevSpan(nPrevSegIndex)
        Dim strLocPred As String = sLocs(nPrevSegIndex)
        Dim strOrnPred As String = sOrns(nPrevSegIndex)
        Dim nNextSegIndex As Integer = CSSharedFunctions.GetNextSegIndex(nSegIndex, oSegs, oSegsWLs)
        Dim oNextSeg As CompSegment = oSegs(nNextSegIndex)
        Dim oNextSegSgmg As WindowList = oSegsWLs(nNextSegIndex)
        Dim oNextSegSgmgCW As WindowList = oSegsWLsCW(nNextSegIndex)
        Dim strLevSpanSucc As String = sLevSpan(nNextSegIndex)
        Dim strLocSucc As String = sLocs(nNextSegIndex)
        Dim strOrnSucc As String = sOrns(nNextSegIndex)

        Dim nAdditions As Integer = 0
        ' Each bordering segment that turns a corner, or each Head next to another Head, adds 12
        ' to the length at the 12 * nAdditions step. A single-window group gets no additions.
        ' Example: a Head with a RightSide before it and a LeftSide after it gives 2, so 24.
        If sgmg.WIDs.Count > 1 Then
          Select Case strLocCur
            Case "Sill"
              If strLocPred = "LeftSide" Then nAdditions += 1
              If strLocSucc = "RightSide" Then nAdditions += 1
            Case "LeftSide"
              ' A LeftSide that follows a Left-Step head gets no addition for it, and the same
              ' holds for a RightSide before a Right-Step.
              If strLocPred = "Head" And sSteps(nPrevSegIndex) <> "Left-Step" Then nAdditions += 1
              If strLocSucc = "Sill" Then nAdditions += 1
            Case "Head"
              If strLocPred = "RightSide" Then nAdditions += 1
              If strLocSucc = "LeftSide" Then nAdditions += 1
              If strLocPred = "Head" Then nAdditions += 1
              If strLocSucc = "Head" Then nAdditions += 1
            Case "RightSide"
              If strLocPred = "Sill" Then nAdditions += 1
              If strLocSucc = "Head" And sSteps(nNextSegIndex) <> "Right-Step" Then nAdditions += 1
          End Select
        End If

        'get the settings. 
        Dim compsetObj As CompSettings = Nothing

        Dim kworig As Single = 0
        Dim kwbev As Single = 0
        Dim kwangle2 As Single = 0
        Dim lwbev As Single = 0
        Dim lwhorz As Single = 0
        Dim rwangle As Single = 0
        Dim rwbev As Single = 0
        Dim scwbev As Single = 0

        'Create the interior casing/accessories part if the user has selected one
        If strInteriorCasingWCUnit <> "" And strInteriorCasingWCUnit <> "None" Then
          'Create the part description depending upon the orientation 
          Dim sPartDesc As String = CSSharedFunctions.BOM_CreatePartDescription(strInteriorCasingWCUnit, strSpecies, "", strLocCur, False)
          'Determine the profile number of the product from the segment and the location
          Dim strIntCasingProfileNum As String = WoodAddInteriorCasingParts_GetProfile(strInteriorCasingWCUnit, strLocCur, common)
          'Determine the outside and inside lengths of the part
          Dim CompLen As Single = 0

          ' A 9999 profile, or a custom casing with no profile number, starts at 12. With the
          ' example above the length is 12 + 24 = 36.
          If strIntCasingProfileNum = "9999" Or _
            (strInteriorCasingWCUnit = "Custom Interior Casing" And strCustomProfileNumber = "") Then
            'To add on to rough framing/block, add 12" length on every segment
            CompLen = 12
          End If

          'Add length for every addition to the trim
          If nAdditions > 0 Then
            CompLen += 12 * nAdditions
          End If

          ' All eight width settings start at the trim width before the set-back adjustments.
          kworig = WidthSng
          lwbev = WidthSng
          kwangle2 = WidthSng
          scwbev = WidthSng
          kwbev = WidthSng
          lwhorz = WidthSng
          rwangle = WidthSng
          rwbev = WidthSng

          Dim revtype As String = ""
          Dim kwRevType As String = ""
          'Add feather for segs that are set-back
          If bDoorInCurSegSgmg Then
            ' For door or floor-sill segments, kworig and kwbev drop to 0 and the type becomes
            ' "SL".
            kworig = 0
            kwbev = 0

            revtype = "SL"
            kwRevType = "SL"
          ElseIf bStoolInCurSegSgmg Then
            ' Stool segments zero only kworig. Their sill gets 10 more, and it only reaches here
            ' on a Wall Display unit.
            kworig = 0
            revtype = "SL"
            kwRevType = "SL"
            If strLocCur = "Sill" Then CompLen = CompLen + 10
          End If

          'Add perfect fit
          CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(kwbev, lwhorz, rwangle, rwbev, kworig, lwbev, kwangle2, scwbev, "", "", "", "", "", "", "", "", revtype, revtype, kwRevType, kwRevType, "", "", compsetObj)

          If strAdjToSB <> "" Then oBomInstructions.Add(New TormeVex.MultilevelBomInstruction("GeoBomSegJoinCWIndex", strAdjToSB))

          'Append the instructions specific to this part
          oBomInstructions.Add(New TormeVex.MultilevelBomInstruction("Interior Finish", strFinish))
          oBomInstructions.Add(New TormeVex.MultilevelBomInstruction("Color", strColor))
          oBomInstructions.Add(New TormeVex.MultilevelBomInstruction("Species", strSpecies))
          oBomInstructions.Add(New TormeVex.MultilevelBomInstruction("Loose Interior Casing/Accessories", "Yes"))
          oBomInstructions.Add(New TormeVex.MultilevelBomInstruction("Component Part Name", "Interior Casing/Accessories-Complete Set"))

          Select Case strLocCur
            Case "Head"
              oBomInstructions.Add(New TormeVex.MultilevelBomInstruction("Component Part Name 2", "Interior Casing/Accessories-Head"))
            Case "LeftSide"
              oBomInstructions.Add(New TormeVex.MultilevelBomInstruction("Component Part Name 2", "Interior Casing/Accessories-Left"))
            Case "RightSide"
              oBomInstructions.Add(New TormeVex.MultilevelBomInstruction("Component Part Name 2", "Interior Casing/Accessories-Right"))
            Case "Sill"
              oBomInstructions.Add(New TormeVex.MultilevelBomInstruction("Component Part Name 2", "Interior Casing/Accessories-Sill"))
          End Select

          'Create the part
          CSSharedFunctions.CreatePartGeoBOM_CreatePart(sPartDesc, strIntCasingProfileNum, "Wood Part", "Interior Casing", CompLen, compsetObj, common.Windows(0), MultilevelBom, oSegs, CurSeg, oBomInstructions)
        End If
      End If
    Next

    ' Parts are combined only after every segment is processed, and before the count check decides
    ' whether the BOM is kept.
    CSSharedFunctions.CreatePartGeoBom_CombineGeoBomParts(MultilevelBom)

    'Add the interior casing/accessories to the common object if it has parts
    If MultilevelBom.Parts.Count > 0 Then
      common.MultiLevelBOM.Add(MultilevelBom)  'Add the mulled group interior casing/accessories to the common object
    End If
  End Sub
  ''' <summary>
  ''' Maps the casing selection to a profile number. A custom selection returns the upper-cased
  ''' custom profile number, or "9999" when that is empty. Any unlisted selection returns "9999",
  ''' which the caller treats as needing the extra 12.
  ''' </summary>
  Private Function WoodAddInteriorCasingParts_GetProfile(ByVal strPart As String, ByVal strOrientation As String, ByVal common As AVSACommon) As String
    'This routine returns the profile number of the interior casing/accessories based on the input parameters

    WoodAddInteriorCasingParts_GetProfile = ""
    Dim strCustomProfileNumber As String = GetQuestionCurrentStringValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Custom Interior Casing Profile#", True).ToUpper
    Select Case strPart
      Case "Colonial - Profile 8802" : WoodAddInteriorCasingParts_GetProfile = "8802"
      Case "Ranch - Profile 8800" : WoodAddInteriorCasingParts_GetProfile = "8800"
      Case "Profile 8803" : WoodAddInteriorCasingParts_GetProfile = "8803"
      Case "Profile 8809" : WoodAddInteriorCasingParts_GetProfile = "8809"
      Case "Profile 8811" : WoodAddInteriorCasingParts_GetProfile = "8811"
      Case "Profile 8813" : WoodAddInteriorCasingParts_GetProfile = "8813"
      Case "Profile 8815" : WoodAddInteriorCasingParts_GetProfile = "8815"
      Case "Profile 8817" : WoodAddInteriorCasingParts_GetProfile = "8817"
      Case "Profile 8819" : WoodAddInteriorCasingParts_GetProfile = "8819"
      Case "Profile 8821" : WoodAddInteriorCasingParts_GetProfile = "8821"
      Case "Profile 8825" : WoodAddInteriorCasingParts_GetProfile = "8825"
      Case "Profile 8827" : WoodAddInteriorCasingParts_GetProfile = "8827"
      Case "Profile 8829" : WoodAddInteriorCasingParts_GetProfile = "8829"
      Case "Profile 8831" : WoodAddInteriorCasingParts_GetProfile = "8831"
      Case "Profile 8833" : WoodAddInteriorCasingParts_GetProfile = "8833"
      Case "Profile 8835" : WoodAddInteriorCasingParts_GetProfile = "8835"
      Case "Profile 8837" : WoodAddInteriorCasingParts_GetProfile = "8837"
      Case "Custom Interior Casing"
        WoodAddInteriorCasingParts_GetProfile = strCustomProfileNumber
        If WoodAddInteriorCasingParts_GetProfile = "" Then WoodAddInteriorCasingParts_GetProfile = "9999"
      Case Else : WoodAddInteriorCasingParts_GetProfile = "9999"
    End Select

  End Function
  Private Function WoodAddExteriorCasingParts_RunNewLogic() As Boolean
    Return True
  End Function
#End Region

End Class
