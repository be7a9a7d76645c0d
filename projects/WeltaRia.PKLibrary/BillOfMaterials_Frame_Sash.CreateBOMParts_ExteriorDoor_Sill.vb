' Builds the sill part of a multilevel bill of materials for one exterior door frame segment. It
' first reads the configuration answers from the window, its wrapping and the parent common. From
' these it works out the panel count, the sills per hinging code, the bumper and threshold
' species, the thermal break and the span of the sill run the door is aligned with. It then
' branches on the Door Sill answer and the operation (aluminum inswing weep sill, adjustable
' inswing, aluminum outswing, ADA, wood sills) to emit parts. An outswing threshold block runs
' after the branch. Parts are added either geometrically, through GetCompSettings followed by
' CreatePartGeoBOM_CreatePart against the rotated segments, or by CreatePartByLookup with a Cut
' Length instruction. Parts that span several mulled units are skipped when an exterior door sits
' directly to the left at the same height, or, for ADA sills, when this door is not the first
' window of the run.
Imports TormeVex

Partial Public Class BillOfMaterials_Frame_Sash
  Inherits WeltaRia.VSAPKLibrary

  ''' <summary>
  ''' oSeg supplies CompLength for the per-panel cut lengths and its Orientation for every part
  ''' description. oSegs is rotated before any geometric part is created, and that rotated array is
  ''' what the geometric parts receive.
  ''' </summary>
  Private Sub CreateBOMParts_ExteriorDoor_Sill(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal oSegs() As CompSegment, ByVal oSeg As CompSegment)
    '***Modual specific variables***
    Dim instructionList As New MultilevelBomInstructionList
    ' Every CreatePartByLookup call below receives this sequence code unchanged.
    Dim productSequenceCode As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

    '***Standard variables for most methods***
    Dim cpq_IsHerigateDoor As Boolean
    Dim cpq_IsClassicDoor As Boolean
    Dim cpq_IsUltraDoor As Boolean
    Dim cpq_IsExteriorDoor As Boolean
    Dim cpq_IsSwingingDoorTransom As Boolean
    Dim cpq_IsAllStat As Boolean
    Dim cpq_IsFrenchHinged As Boolean
    Dim cpq_WhiteOakThreshold As Boolean
    Dim cpv_ParentCommon As WeltaRia.VSACommon
    Dim seg_ColorFinishType As String
    Dim seg_Qty As Single

    '***Common Exterior Door Determinations***
    cpq_IsHerigateDoor = oWindow.SeriesName.ToString() = "Heritage Series"
    cpq_IsClassicDoor = oWindow.SeriesName.ToString() = "Classic Series"
    cpq_IsUltraDoor = oWindow.SeriesName.ToString() = "Ultra Series"
    Dim cpq_CladProfile As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile")
    cpq_IsExteriorDoor = CSSharedFunctions.CC_IsExteriorDoor(oWindow)
    cpq_IsSwingingDoorTransom = CSSharedFunctions.CC_IsSwingingDoorTransom(oWindow)
    cpq_IsAllStat = CSSharedFunctions.CC_IsAllStat(oWindow)
    cpq_IsFrenchHinged = CSSharedFunctions.CC_IsFrenchHinged(oWindow)
    cpv_ParentCommon = oWindow.ParentCommon

    '***Common Exterior Door Questions***
    Dim cpq_CallWidth As String = ""
    If Not oWindow.Dimensions("Call Width") Is Nothing AndAlso Not oWindow.Dimensions("Call Width").CurrentAnswer Is Nothing Then
      cpq_CallWidth = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
    End If
    ' The species come from instructions the assembly already carries, not from window questions.
    ' Frame Species is later copied onto the wood parts.
    Dim cpq_FrameSpecies As String = GetInstructionValues(oAssembly.Instructions("Frame Species"))
    Dim cpq_InteriorSpecies As String = GetInstructionValues(oAssembly.Instructions("Interior Species"))
    Dim cpq_ExteriorSpecies As String = GetInstructionValues(oAssembly.Instructions("Exterior Species"))

    ' Two finish lookups are made. The exterior one supplies the color fields and the interior one
    ' supplies the finish type that decides the Color instruction of the thresholds and the
    ' interior nosing.
    Dim cpq_FrameExteriorFinish As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
    Dim cpq_FrameInteriorFinish As CSSharedFunctions.MilenixSpeciesFinishColorInfo = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
    Dim cpq_FrameFinishColor As String = cpq_FrameExteriorFinish.ColorCode
    Dim cpq_FrameFinishColorAbbr As String = cpq_FrameExteriorFinish.ColorAbbreviation
    Dim cpq_FrameFinishColorQA As String = cpq_FrameExteriorFinish.Color_QA
    Dim cpq_FrameInteriorFinishType As String = cpq_FrameInteriorFinish.ColorFinish
    Dim cpq_FrameExteriorFinishType As String = cpq_FrameExteriorFinish.ColorFinish
    Dim cpq_FrameFinishType As String = cpq_FrameInteriorFinishType
    ' For Heritage doors with an exterior finish type, the interior and exterior types are joined
    ' with a slash, e.g. "Stain" and "Paint" give "Stain/Paint".
    If oWindow.SeriesName = "Heritage Series" And cpq_FrameExteriorFinishType <> "" Then
      cpq_FrameFinishType += "/" & cpq_FrameExteriorFinishType
    End If

    Dim cpq_Hinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
    Dim cpq_Operation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation")
    ' The sill choice and sill color come from the wrapping's Casing-Jambs-Trim group. The color
    ' answer is then split by two helpers into the color and finish type strings written onto the
    ' metal sill parts.
    Dim cpq_DoorSill As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill")
    Dim cpq_DoorSillColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill Color")
    Dim DoorSillColor_Color As String = GetDoorSillColor_Color(cpq_DoorSillColor)
    Dim DoorSillColor_FinishType As String = GetDoorSillColor_FinishType(cpq_DoorSillColor)
    Dim cpq_SidelightOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sidelite Operation")
    Dim cpq_FrameThickness As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness")
    Dim cpq_WeatherstripColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Weatherstrip Color")
    Dim cpq_xtJambDepth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth")
    ' The fractional jamb depth text becomes a Single. This number drives the nosing count, the
    ' screen post thickness and several part-number tables below.
    Dim xtJambDepth As Single = CommonConstants.Frac2Num(cpq_xtJambDepth)
    Dim xtJambDepth_Sill As Single = xtJambDepth
    ' Jamb Base and Jambs Exact are read from the first window of the parent common rather than
    ' from oWindow, so the common must hold at least one window.
    Dim cpq_xtJambBase As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(cpv_ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Base", False)
    Dim xtJambBase As Single = CommonConstants.Frac2Num(cpq_xtJambBase)
    Dim cpq_ExactJambs As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(cpv_ParentCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Exact")
    Dim cpq_ExtendedHorns As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Extended Horns")
    Dim cpq_ModernTrimJambExtWidth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Modern Trim Extension Jamb")
    Dim cpq_CustomExtWidth As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Custom Extended Horns Size")
    ' This is kept as Object, so the later additions and the "> 0" test on it are late-bound
    ' numeric operations on whatever Frac2Num returns.
    Dim cpq_CustomWidthNum As Object = CommonConstants.Frac2Num(cpq_CustomExtWidth)
    Dim cpq_SillNosingCutBack As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing Cut Back Size")
    Dim cpq_ExteriorCasingAccessories As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
    ' When the exterior casing answer mentions B8329, only the depth used for the inswing wood
    ' sill lookup drops by 1.25, e.g. 6.5625 becomes 5.3125. All other rules keep the full
    ' xtJambDepth.
    If cpq_ExteriorCasingAccessories.Contains("B8329") Then
      xtJambDepth_Sill = xtJambDepth - 1.25
    End If
    Dim cpq_BackBand As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Back Band")
    Dim cpq_Screen As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen")
    Dim cpq_ScreenTrack As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen Track")
    Dim cpq_Performance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")

    ' The adjustable-sill nosing is created with this starting quantity of 1 because that branch
    ' never reassigns seg_Qty.
    seg_Qty = 1
    ' This thickness is fetched through the library class function with the id 1028. It is only
    ' used by the outswing interior sill nosing, which is shortened by twice this value on deep
    ' jambs.
    Dim frontGlazeWidextOffset As Single = CSng(oWindow.LibraryObject.RunPKLibraryClassFunction(1028, "BillOfMaterials_Wrapping", "WoodAddExtensionJambParts_GetXJBInfo_TypicalThicknesss"))
    Dim iQty_Panels As Single
    ' iQty_Panels stays 0 when the windowset or its Number of Panels Wide question is missing. The
    ' panel loop below then runs zero times, and every "iQty_Panels > intSillQty" test is False.
    If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
      iQty_Panels = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
    End If
    'CheckBox: Modify Panel Widths
    Dim isModifyPanelWidth As Boolean = False
    Dim dimQue As WeltaRia.Dimension = oWindow.Dimensions("Modify Panel Widths")
    ' The flag is set only when both the question and its answer are visible and the backend
    ' answer is "Yes". When set, several parts below switch to a single piece cut to the full
    ' segment CompLength.
    If Not dimQue Is Nothing _
    AndAlso dimQue.Visible _
    AndAlso Not dimQue.CurrentAnswer Is Nothing _
    AndAlso dimQue.CurrentAnswer.Visible _
    AndAlso dimQue.CurrentAnswerBackendName = "Yes" Then
      isModifyPanelWidth = True
    End If

    '***SillAssembly***
    Dim intSillQty As Single = 0
    ' Venting sidelites keep the sill count at 0. Otherwise the count equals the number of S
    ' letters in the hinging code, e.g. SAAL gives 1, SSAR gives 2, SSSAL gives 3 and SSSS gives
    ' 4. Codes that are not listed also give 0. With four panels and SAAL, iQty_Panels -
    ' intSillQty leaves 3 panels that get trough fillers or thresholds.
    If Not cpq_SidelightOperation.Contains("Venting") Then
      Select Case cpq_Hinging
        Case "AASL", "AASR", "ASALL", "ASALR", "ASARL", "ASARR", "ASALL", "ASALR", "ASARL", "ASARR", "ASL", "ASR", "S", "SAAL", "SAAR", "SAL", "SAR", "SDLT"
          intSillQty = 1
        Case "AASSL", "AASSR", "ASSALR", "ASSARL", "ASSL", "ASSR", "SAASL", "SAASR", "SASL", "SASR", "SS", "SSAAL", "SSAAR", "SSAL", "SSAR"
          intSillQty = 2
        Case "ASSSL", "ASSSR", "SASSL", "SASSR", "SSASL", "SSASR", "SSS", "SSSAL", "SSSAR"
          intSillQty = 3
        Case "SSSS"
          intSillQty = 4
      End Select
    End If

    'Assign color codes
    Dim cpq_WeatherstripBumperSill As String = cpq_InteriorSpecies
    If cpq_DoorSill.Contains("Mahogany") Then
      cpq_WeatherstripBumperSill = "Mahogany"
    ElseIf cpq_DoorSill = "Custom Species Wood Sill" Then
      cpq_WeatherstripBumperSill = "Species Undefined"
      Dim cpq_CustomQG As WeltaRia.QuestionGroup = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
      If Not cpq_CustomQG Is Nothing AndAlso cpq_CustomQG.HasVisibleQuestions() Then
        Dim cpq_CustomQuest As WeltaRia.Question = cpq_CustomQG.Questions("Custom Species Wood Sill")
        If Not cpq_CustomQuest Is Nothing AndAlso cpq_CustomQuest.Visible AndAlso (Not cpq_CustomQuest.CurrentStringValue Is Nothing) AndAlso cpq_CustomQuest.CurrentStringValue <> "" Then
          cpq_WeatherstripBumperSill = cpq_CustomQuest.CurrentStringValue
        End If
      End If
    Else
      If cpq_InteriorSpecies.Contains("Fir") Or cpq_InteriorSpecies.Contains("Pine") Or cpq_InteriorSpecies = "Oak" Or cpq_DoorSill.Contains("Oak") Then
        cpq_WeatherstripBumperSill = "Oak"
      End If
    End If
    ' cpq_bc_ColorSpecies feeds the thresholds and the interior nosing, and it becomes "White Oak"
    ' when that threshold applies. cpq_WeatherstripBumperSill stays as chosen above for the wood
    ' sills and the threshold covers.
    Dim cpq_bc_ColorSpecies As String = cpq_WeatherstripBumperSill
    cpq_WhiteOakThreshold = CSSharedFunctions.CC_WhiteOakThreshold(oWindow)
    If cpq_WhiteOakThreshold = True Then
      cpq_bc_ColorSpecies = "White Oak"
    End If

    '***check sill nosing thermal break
    Dim sillThermalBreakWidth As Single = 0
    ' A 5 is only assigned for exterior doors. The last alternative needs both Outswing and an
    ' aluminum sill, because the inner And binds tighter than the surrounding Or terms.
    If cpq_IsExteriorDoor And (cpq_DoorSill.StartsWith("Adjustable") _
                                             Or cpq_DoorSill.Contains("Edge Glue") _
                                             Or cpq_DoorSill = "Mahogany" _
                                             Or cpq_DoorSill = "Oak" _
                                             Or cpq_DoorSill = "Custom Species Wood Sill" _
                                             Or (cpq_Operation = "Outswing" And cpq_DoorSill.Contains("Aluminum"))) Then
      sillThermalBreakWidth = 5
    End If

    'init variables
    Dim seg_PartNoDash As String = ""
    Dim seg_PartNo As String = ""
    Dim seg_Phantom As String = ""
    Dim seg_Choice As String = ""
    Dim seg_Dash As String = ""
    Dim seg_Length As Single = 0.0F
    Dim seg_LengthOptimization As Single = 0.0F
    Dim seg_Desc As String = ""
    Dim seg_Jamb As String = ""
    Dim seg_CompSetting As New CompSettings
    Dim Rat As Single = 0.0F
    Dim seg_Width As Single = 0.0F
    Dim jambdepthwidth As Single = 0.0F
    Dim Lat As Single = 0.0F
    Dim sillWindow_Width As Single = 0.0F
    Dim sillWindow_Height As Single = 0.0F
    Dim Lat_sillext As Single = 0.0F
    Dim seg_Rotate As Single = 0.0F
    Dim Rat_sillext As Single = 0.0F

    Dim sillWindowSet As WeltaRia.WindowList = oWindow.SubUnits.GetByType(WeltaRia.SubUnitTypes.WindowSet)   '***create a window set of all sills***
    ' The rotated segments replace the originals for every geometric part created later in this
    ' method.
    oSegs = CSSharedFunctions.RotateCompSegments(oSegs)
    ' The sash OSM width is the base length for the default trough filler and shelter plank (plus
    ' 0.265625) and for the outswing sill weatherstrip. For example, a width of 34 gives
    ' 34.265625.
    sillWindow_Width = CSSharedFunctions.CustomValue("CalculateSashOSMWidth", oWindow.ParentCommon, oWindow)
    sillWindow_Height = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", oWindow.ParentCommon, oWindow)

    Dim aryAllPartDash As New List(Of String)
    Dim aryAllPartWidth As New List(Of Single)
    Dim aryAllPartHeight As New List(Of Single)
    ' The lists are indexed 0 to iQty_Panels - 1, one entry per panel. Only the hinging dash and
    ' the width are read later, by the per-panel threshold covers.
    For i As Integer = 0 To CInt(iQty_Panels - 1)
      aryAllPartDash.Add(CreateBOMParts_ExteriorDoor_Frame_GetPanelHingingByIndex(oWindow, i))
      aryAllPartWidth.Add(CreateBOMParts_ExteriorDoor_Frame_GetPanelWidthByIndex(oWindow, i))
      aryAllPartHeight.Add(CreateBOMParts_ExteriorDoor_Frame_GetPanelHeightByIndex(oWindow, i))
    Next

    ' The width starts as the window width and is replaced by a visible, positive Overall Frame
    ' Width answer. It is recomputed from the sill run's span once that run is known.
    Dim overall_FrameWidth As Single = oWindow.Width
    For Each pQG As WeltaRia.QuestionGroup In cpv_ParentCommon.WrappingQuestionGroups
      'Obtain Overall DImension
      If (pQG.Name = "Overall Dimensions") Then
        For Each OverallDimension As WeltaRia.Question In pQG.Questions
          If (OverallDimension.BackendName = "Overall Frame Width") And (OverallDimension.CurrentFloatValue > 0) And OverallDimension.Visible = True Then
            overall_FrameWidth = OverallDimension.CurrentFloatValue
          End If
        Next OverallDimension
      End If
    Next pQG
    ' The same scan is made for Overall Unit Dimension Width. Like the frame width, this value is
    ' recomputed from the sill run further down.
    Dim overall_UnitWidth As Single = oWindow.Width
    For Each pQG As WeltaRia.QuestionGroup In cpv_ParentCommon.WrappingQuestionGroups
      'Obtain Overall DImension
      If (pQG.Name = "Overall Dimensions") Then
        For Each OverallDimension As WeltaRia.Question In pQG.Questions
          If (OverallDimension.BackendName = "Overall Unit Dimension Width") And (OverallDimension.CurrentFloatValue > 0) And OverallDimension.Visible = True Then
            overall_UnitWidth = OverallDimension.CurrentFloatValue
          End If
        Next OverallDimension
      End If
    Next pQG
    Dim ModelSSAs As New List(Of String)
    Dim ModelMSAs As New List(Of String)
    ' The two lists are filled from the rotated segments by the shared helper.
    Call CreatePartGeoBom_CombineGeoBomParts_GetInfo(oSegs, ModelSSAs, ModelMSAs)
    Dim seg_Orientation As String = oSeg.Orientation.ToString()

    Dim Leg_SashHeader As Single = 0
    Dim Reg_SashHeader As Single = 0
    ' The thermal-break width goes to the side named by the segment orientation. Any other
    ' orientation leaves both values at 0.
    If seg_Orientation = "LeftSide" Then
      Leg_SashHeader = sillThermalBreakWidth
      Reg_SashHeader = 0
    ElseIf seg_Orientation = "RightSide" Then
      Leg_SashHeader = 0
      Reg_SashHeader = sillThermalBreakWidth
    Else
      Leg_SashHeader = 0
      Reg_SashHeader = 0
    End If

    Dim offSettings As OffsetSettings
    ' The frame tip-to-tip offsets come from library function 215. Lat takes the right-side offset
    ' and Rat the left-side offset. These become the nosing end lengths and the additions to the
    ' unit width.
    offSettings = LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsetsWindow", New Object() {oWindow.ParentWindowset, WeltaRia.TipToTipTypes.Frame, oWindow})
    Lat = offSettings.RightSideOffset
    Rat = offSettings.LeftSideOffset
    Dim Tat As Single = 0.0625
    Lat_sillext = 0.0F
    Rat_sillext = 0.0F
    Dim sillSegWindows As New WeltaRia.WindowList

    Dim addMulled As WeltaRia.Mull = Nothing
    Dim addMulled2 As WeltaRia.Mull = Nothing
    Dim bAddLeftHorn As Boolean = False
    Dim bAddRightHorn As Boolean = False
    Dim bAddLeftMulledWindowSill As Boolean = True
    Dim bAddRightMulledWindowSill As Boolean = True

    ' Because And binds tighter than Or, the Inswing test qualifies only the aluminum case. Edge
    ' glue, oak, mahogany, custom wood and ADA sills use the first helper for either operation.
    ' Adjustable and outswing aluminum sills use the field-and-factory helper. Both helpers
    ' receive the run list, the two mull slots and the horn and mulled-sill flags, and the code
    ' after them reads all of these.
    If cpq_DoorSill.Contains("Edge Glue") Or cpq_DoorSill = "Oak" Or cpq_DoorSill = "Mahogany" Or cpq_DoorSill = "Custom Species Wood Sill" Or cpq_DoorSill.Contains("ADA") Or cpq_DoorSill.StartsWith("Aluminum") And cpq_Operation = "Inswing" Then
      GetExteriorDoorAlignedAtSillPartInfo(oWindow, sillSegWindows, addMulled, addMulled2, bAddLeftHorn, bAddRightHorn, bAddLeftMulledWindowSill, bAddRightMulledWindowSill)
    Else
      GetExteriorDoorAlignedAtSill_FieldAndFactoryMulled(oWindow, sillSegWindows, addMulled, addMulled2, bAddLeftHorn, bAddRightHorn, bAddLeftMulledWindowSill, bAddRightMulledWindowSill)
    End If
    ' The run list must hold at least one window, since its first StartX and last EndX are read
    ' directly. Windows spanning 0 to 36 and 36.5 to 72.5 give a frame width of 72.5.
    Dim segParts_StartX As Single = sillSegWindows(0).StartX
    Dim segParts_EndX As Single = sillSegWindows(sillSegWindows.Count - 1).EndX
    overall_FrameWidth = segParts_EndX - segParts_StartX
    overall_UnitWidth = overall_FrameWidth
    ' With casing present, each side flagged for a mulled sill adds its tip-to-tip offset. For
    ' example, 72.5 with both flags set and offsets of 1 gives a unit width of 74.5. With "No
    ' Casing" or no answer, the unit width equals the frame width.
    If bAddLeftMulledWindowSill And Not (cpq_ExteriorCasingAccessories = "No Casing" Or cpq_ExteriorCasingAccessories = "") Then
      overall_UnitWidth += Rat
    End If
    If bAddRightMulledWindowSill And Not (cpq_ExteriorCasingAccessories = "No Casing" Or cpq_ExteriorCasingAccessories = "") Then
      overall_UnitWidth += Lat
    End If

    '***Door Sill Assembly***
    If cpq_DoorSill.StartsWith("Aluminum") And cpq_Operation = "Inswing" Then
      '***Aluminum Weep Sill***
      '***Weep Sill Base***
      seg_Choice = "Weep Sill Base"
      ' The weep sill base is created as a geometric part, so its length comes from the segment
      ' and the comp settings built just after these instructions, not from a Cut Length
      ' instruction.
      seg_PartNo = "B1095"
      seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , "Mill", seg_Orientation)
      instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
      instructionList.Add(New MultilevelBomInstruction("Color", "Mill"))
      instructionList.Add(New MultilevelBomInstruction("Finish Type", "Mill"))
      ' seg_CompSetting is the single settings object passed to every geometric part in this
      ' method. Each geometric create here is preceded by its own GetCompSettings call that fills
      ' it.
      CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(1.21875F, , , , , -0.6875F, , -0.6875F, , , , , , , , , , , "SL", , , , seg_CompSetting)
      CSSharedFunctions.CreatePartGeoBOM_CreatePart(seg_Desc, seg_PartNo, "Aluminum Extrusion", seg_Choice, 0, seg_CompSetting, oWindow, oAssembly, oSegs, oSeg, instructionList)

      ' Trough fillers cover the panels that have no sill of their own. With 3 panels and one sill
      ' there are 2 fillers, but a French hinged unit always gets a single filler.
      If iQty_Panels > intSillQty Then
        '***Weep Sill Trough Filler***
        seg_Choice = "Weep Sill Trough Filler"
        seg_PartNo = "B5083"
        seg_Qty = iQty_Panels - intSillQty
        If cpq_IsFrenchHinged Then 'check for French hinged
          seg_Qty = 1
        End If
        seg_Length = 0.0F

        ' The length depends on panel count and French hinging. With a CompLength of 72, a single
        ' panel gives 70.453125 and a French pair gives 70.5. French units of 3 or 4 panels use
        ' the pair formula. Every other case uses the sash width plus 0.265625.
        If iQty_Panels = 1 Then
          seg_Length = oSeg.CompLength - 1.546875
        ElseIf cpq_IsFrenchHinged And iQty_Panels = 2 Then
          seg_Length = oSeg.CompLength - 1.5
        ElseIf cpq_IsFrenchHinged And iQty_Panels = 3 Then
          seg_Length = (oSeg.CompLength - 6.3828125) / 3 * 2 + 1.796875
        ElseIf cpq_IsFrenchHinged And iQty_Panels = 4 Then
          seg_Length = (oSeg.CompLength - 8.1875) / 4 * 2 + 1.796875
        Else
          seg_Length = sillWindow_Width + 0.265625
        End If

        'Modify Panel Width
        If isModifyPanelWidth = True Then
          seg_Qty = 1
          seg_Length = oSeg.CompLength
        End If
        seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , "Rustic", seg_Orientation)
        instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        instructionList.Add(New MultilevelBomInstruction("Color", "Rustic"))
        instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
        CreatePartByLookup(oAssembly, "Vinyl Component", seg_PartNo, seg_PartNo, seg_Desc, seg_Qty, "", seg_Choice, productSequenceCode, instructionList)
      End If

      'check for each unit
      seg_Length = 0.0F
      ' Covers are sized per panel. With a CompLength of 72, two separate panels each get (72 -
      ' 4.5625) / 2 = 33.71875, while a French pair is treated like a single panel at 69.1875.
      ' Counts above four leave the length at 0.
      If iQty_Panels = 1 Then
        seg_Length = oSeg.CompLength - 2.8125
      ElseIf cpq_IsFrenchHinged And iQty_Panels = 2 Then
        seg_Length = oSeg.CompLength - 2.8125
      ElseIf iQty_Panels = 2 Then
        seg_Length = (oSeg.CompLength - 4.5625) / 2
      ElseIf iQty_Panels = 3 Then
        seg_Length = (oSeg.CompLength - 6.3125) / 3
      ElseIf iQty_Panels = 4 Then
        seg_Length = (oSeg.CompLength - 8.09375) / 4
      End If
      ' Normally there is one cover per panel. French units drop the hinged pair, so 3 panels give
      ' 1 and 4 panels give 2 here. A French pair alone gets 1.
      seg_Qty = iQty_Panels
      If cpq_IsFrenchHinged And iQty_Panels > 2 Then 'check for French hinged
        seg_Qty = iQty_Panels - 2
      ElseIf cpq_IsFrenchHinged Then
        seg_Qty = 1
      End If

      'Modify Panel Width
      If isModifyPanelWidth = True Then
        seg_Qty = 1
        seg_Length = oSeg.CompLength
      End If

      '***Check For Each Unit***
      '***Weep Sill Cover***
      seg_Choice = "Weep Sill Cover"
      ' The cover and its clip share the same per-panel length and quantity. They take the sill
      ' color and finish type, so a sill color change reaches both through the two helper results.
      seg_PartNo = "B1089"
      seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , DoorSillColor_Color, seg_Orientation)
      instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
      instructionList.Add(New MultilevelBomInstruction("Color", DoorSillColor_Color))
      instructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))
      instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
      CreatePartByLookup(oAssembly, "Aluminum Extrusion", seg_PartNo, seg_PartNo, seg_Desc, seg_Qty, DoorSillColor_Color, seg_Choice, productSequenceCode, instructionList)

      '***Weep Sill Cover Clip***
      seg_Choice = "Weep Sill Cover Clip"
      seg_PartNo = "B1090"
      seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , DoorSillColor_Color, seg_Orientation)
      instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
      instructionList.Add(New MultilevelBomInstruction("Color", DoorSillColor_Color))
      instructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))
      instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
      CreatePartByLookup(oAssembly, "Aluminum Extrusion", seg_PartNo, seg_PartNo, seg_Desc, seg_Qty, DoorSillColor_Color, seg_Choice, productSequenceCode, instructionList)
      ' Each cover gets a left and a right end gasket, both added in the cover quantity. Each
      ' gasket gets its own Profile, Orientation, Parent Assembly and Part Class instructions.
      instructionList.Add(New MultilevelBomInstruction("Profile", "BHDTD"))
      instructionList.Add(New MultilevelBomInstruction("Part Orientation", "Left"))
      instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
      instructionList.Add(New MultilevelBomInstruction("Part Class", "Hardware"))
      CreatePartByLookup(oAssembly, "Hardware", "BFMTD", "5023910", "End Gasket Weep Sill Cover Left", seg_Qty, , "End Gasket Weep Sill Cover", productSequenceCode, instructionList)
      instructionList.Add(New MultilevelBomInstruction("Profile", "BHDTD"))
      instructionList.Add(New MultilevelBomInstruction("Part Orientation", "Right"))
      instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
      instructionList.Add(New MultilevelBomInstruction("Part Class", "Hardware"))
      CreatePartByLookup(oAssembly, "Hardware", "BFMTD", "5024080", "End Gasket Weep Sill Cover Right", seg_Qty, , "End Gasket Weep Sill Cover", productSequenceCode, instructionList)

      '***Weep Sill Weatherstrip***
      seg_Choice = "Weep Sill Weatherstrip"
      ' The weatherstrip is cut to the same per-panel length as the cover it runs with.
      seg_PartNo = "B5055"
      seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , "Brown", seg_Orientation)
      instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
      instructionList.Add(New MultilevelBomInstruction("Color", "Brown"))
      instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
      CreatePartByLookup(oAssembly, "Weatherstrip", seg_PartNo, "5090250", seg_Desc, seg_Qty, DoorSillColor_Color, seg_Choice, productSequenceCode, instructionList)

      ' French units of 3 or 4 panels get one extra cover set sized for the hinged pair. With a
      ' CompLength of 72 and 3 panels, that is (72 - 6.3828125) / 3 * 2 + 1.796875, about 45.54.
      ' Modified panel widths skip this set because the earlier set was already cut to full
      ' length.
      If cpq_IsFrenchHinged And iQty_Panels > 2 And isModifyPanelWidth = False Then
        If iQty_Panels = 3 Then
          seg_Length = (oSeg.CompLength - 6.3828125) / 3 * 2 + 1.796875
        ElseIf iQty_Panels = 4 Then
          seg_Length = (oSeg.CompLength - 8.1875) / 4 * 2 + 1.796875
        End If

        '***Weep Sill Cover***
        seg_Choice = "Weep Sill Cover"
        seg_PartNo = "B1089"
        seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , DoorSillColor_Color, seg_Orientation)
        instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        instructionList.Add(New MultilevelBomInstruction("Color", DoorSillColor_Color))
        instructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))
        instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
        CreatePartByLookup(oAssembly, "Aluminum Extrusion", seg_PartNo, seg_PartNo, seg_Desc, 1, DoorSillColor_Color, seg_Choice, productSequenceCode, instructionList)

        '***Weep Sill Cover Clip***
        seg_Choice = "Weep Sill Cover Clip"
        seg_PartNo = "B1090"
        seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , DoorSillColor_Color, seg_Orientation)
        instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        instructionList.Add(New MultilevelBomInstruction("Color", DoorSillColor_Color))
        instructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))
        instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
        CreatePartByLookup(oAssembly, "Aluminum Extrusion", seg_PartNo, seg_PartNo, seg_Desc, 1, DoorSillColor_Color, seg_Choice, productSequenceCode, instructionList)
        instructionList.Add(New MultilevelBomInstruction("Profile", "BHDTD"))
        instructionList.Add(New MultilevelBomInstruction("Part Orientation", "Left"))
        instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        instructionList.Add(New MultilevelBomInstruction("Part Class", "Hardware"))
        CreatePartByLookup(oAssembly, "Hardware", "BFMTD", "5023910", "End Gasket Weep Sill Cover Left", 1, , "End Gasket Weep Sill Cover", productSequenceCode, instructionList)
        instructionList.Add(New MultilevelBomInstruction("Profile", "BHDTD"))
        instructionList.Add(New MultilevelBomInstruction("Part Orientation", "Right"))
        instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        instructionList.Add(New MultilevelBomInstruction("Part Class", "Hardware"))
        CreatePartByLookup(oAssembly, "Hardware", "BFMTD", "5024080", "End Gasket Weep Sill Cover Right", 1, , "End Gasket Weep Sill Cover", productSequenceCode, instructionList)

        '***Weep Sill Weatherstrip***
        seg_Choice = "Weep Sill Weatherstrip"
        seg_PartNo = "B5055"
        seg_Qty = 1
        seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , "Brown", seg_Orientation)
        instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        instructionList.Add(New MultilevelBomInstruction("Color", "Brown"))
        instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
        CreatePartByLookup(oAssembly, "Weatherstrip", seg_PartNo, "5090250", seg_Desc, seg_Qty, "Brown", seg_Choice, productSequenceCode, instructionList)
      End If

      ' Astragal pieces go between adjacent panels: panels minus one for ordinary units, or panels
      ' minus two when a French pair is present. So 3 ordinary panels give 2, and 3 French panels
      ' give 1. A French pair alone gets none.
      If iQty_Panels > 1 And Not cpq_IsFrenchHinged Or iQty_Panels > 2 And cpq_IsFrenchHinged Then
        seg_Qty = 1
        If iQty_Panels > 1 And Not cpq_IsFrenchHinged Then
          seg_Qty = iQty_Panels - 1
        End If
        If iQty_Panels > 2 And cpq_IsFrenchHinged Then
          seg_Qty = iQty_Panels - 2
        End If

        '***Weep Sill Cover Astragal***
        seg_Choice = "Weep Sill Cover Astragal"
        seg_PartNo = "B1089"
        ' Dark Bronze Anodized sills use their own dash numbers for the astragal cover and clip.
        ' Every other color passes the base part number as the dash.
        If cpq_DoorSillColor = "Dark Bronze Anodized" Then
          seg_PartNoDash = "5156500"
        Else
          seg_PartNoDash = seg_PartNo
        End If
        seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , DoorSillColor_Color, seg_Orientation)
        instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        instructionList.Add(New MultilevelBomInstruction("Color", DoorSillColor_Color))
        instructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))
        ' Astragal covers and clips have a fixed cut length of 1.71875 whatever the panel widths.
        instructionList.Add(New MultilevelBomInstruction("Cut Length", 1.71875))
        CreatePartByLookup(oAssembly, "Aluminum Extrusion", seg_PartNo, seg_PartNoDash, seg_Desc, seg_Qty, DoorSillColor_Color, seg_Choice, productSequenceCode, instructionList)
        seg_Choice = "Weep Sill Cover Clip Astragal"
        seg_PartNo = "B1090"
        If cpq_DoorSillColor = "Dark Bronze Anodized" Then
          seg_PartNoDash = "5156510"
        Else
          seg_PartNoDash = seg_PartNo
        End If

        seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , DoorSillColor_Color, seg_Orientation)
        instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        instructionList.Add(New MultilevelBomInstruction("Color", DoorSillColor_Color))
        instructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))
        instructionList.Add(New MultilevelBomInstruction("Cut Length", 1.71875))
        CreatePartByLookup(oAssembly, "Aluminum Extrusion", seg_PartNo, seg_PartNoDash, seg_Desc, seg_Qty, DoorSillColor_Color, seg_Choice, productSequenceCode, instructionList)
        instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        CreatePartByLookup(oAssembly, "Weatherstrip", "BFMTD", "5024190", "Astragal Gasket", seg_Qty, , "Weatherstrip", productSequenceCode, instructionList)
      End If

      ' This check only looks at factory mulls. When a factory-mulled window directly to the left,
      ' at the same StartY, is an exterior door, the nosings, cap, end plugs and pine threshold
      ' base are left out for this door.
      Dim bAddSill As Boolean = True
      If oWindow.LeftMulls.Count > 0 Then
        For Each oMull As WeltaRia.Mull In oWindow.LeftMulls
          If oMull.MullType = WeltaRia.MullTypes.FactoryMull Then

            For Each oWin As WeltaRia.AWindow In oMull.LeftWindows
              If CommonConstants.SinglesAreEqual(oWin.StartY, oWindow.StartY) Then
                If CSSharedFunctions.CC_IsExteriorDoor(oWin) Then
                  bAddSill = False
                  Exit For
                End If
              End If
            Next
          End If
          If bAddSill = False Then
            Exit For
          End If
        Next
      End If
      If bAddSill = True Then

        Dim totalADExt_Offset As Single = 0.0F
        ' Later rules overwrite earlier ones. A Classic or clad door always ends at 1.25 before
        ' accessory additions, and the Heritage no-casing reset drops any back band addition.
        ' Casing codes then add their widths. For example, an Ultra door with casing containing
        ' BU864 gives 1.0625 + 0.68 = 1.7425.
        If cpq_IsHerigateDoor And cpq_ExteriorCasingAccessories <> "No Casing" Then
          totalADExt_Offset = 1.0625F
        End If
        If cpq_IsHerigateDoor And cpq_BackBand = "Yes" Then
          totalADExt_Offset = totalADExt_Offset + 0.6875
        End If
        If cpq_IsHerigateDoor And cpq_ExteriorCasingAccessories = "No Casing" Then
          totalADExt_Offset = 1.25F
        End If
        If cpq_CladProfile = "Yes" Or cpq_IsClassicDoor Then
          totalADExt_Offset = 1.25F
        End If
        If cpq_IsUltraDoor And cpq_ExteriorCasingAccessories = "No Casing" Then
          totalADExt_Offset = 1.25F
        End If
        If cpq_IsUltraDoor And cpq_ExteriorCasingAccessories <> "No Casing" Then
          totalADExt_Offset = 1.0625F
        End If
        If cpq_ExteriorCasingAccessories.Contains("BU864") Then
          totalADExt_Offset = totalADExt_Offset + 0.68
        End If
        If cpq_ExteriorCasingAccessories.Contains("B842") Then
          totalADExt_Offset = totalADExt_Offset + 0.68
        End If
        If cpq_ExteriorCasingAccessories.Contains("BU865") Then
          totalADExt_Offset = totalADExt_Offset + 0.752
        End If
        If cpq_ExteriorCasingAccessories.Contains("BU866") Then
          totalADExt_Offset = totalADExt_Offset + 0.68
        End If
        If cpq_BackBand.Contains("BU905") Or cpq_IsUltraDoor And cpq_BackBand = "Yes" Then
          totalADExt_Offset = totalADExt_Offset + 0.6875
        End If

        'Nosing count
        Dim nosingCount As Single = 1
        ' The steps are 1.4375 wide up to 12.125, then 1.625. For example, a jamb of 6.5625 with
        ' an offset of 1.7425 gives 8.305, which is 3 nosings.
        Dim overallEstimatedDoorWidth As Single = xtJambDepth + totalADExt_Offset
        If overallEstimatedDoorWidth <= 6.375 Then
          nosingCount = 1
        ElseIf overallEstimatedDoorWidth <= 7.8125 Then
          nosingCount = 2
        ElseIf overallEstimatedDoorWidth <= 9.25 Then
          nosingCount = 3
        ElseIf overallEstimatedDoorWidth <= 10.6875 Then
          nosingCount = 4
        ElseIf overallEstimatedDoorWidth <= 12.125 Then
          nosingCount = 5
        ElseIf overallEstimatedDoorWidth <= 13.75 Then
          nosingCount = 6
        Else
          nosingCount = 7
        End If

        Dim screenPostThickness As Single = 0
        ' The thickness is what is left after a base of 4.5625 and 1.4375 per extra nosing. If
        ' that is negative, one nosing width is added back. For example, 6.5625 with 3 nosings
        ' gives -0.875, then 0.5625.
        screenPostThickness = xtJambDepth - 4.5625 - 1.4375 * (nosingCount - 1)
        If screenPostThickness < 0 Then
          screenPostThickness = screenPostThickness + 1.4375
        End If
        ' Jambs deeper than 7.375 add 1/16.
        If xtJambDepth > 7.375 Then
          screenPostThickness = screenPostThickness + 0.0625
        End If
        ' Thin leftovers of 1/8 or 3/16 are raised to 1/4, except at a jamb of exactly 7.5.
        If (screenPostThickness = 0.125 Or screenPostThickness = 0.1875) And xtJambDepth <> 7.5 Then
          screenPostThickness = 0.25
        End If
        ' These listed jamb depths force the maximum thickness of 1.125.
        If xtJambDepth = 5.75 Or xtJambDepth = 7.1875 Or xtJambDepth = 8.5625 Or xtJambDepth = 8.625 Or xtJambDepth = 11.4375 Then
          screenPostThickness = 1.125
        End If
        ' Anything left outside 0.25 to 1.125 becomes 0, which also removes the notch. A door with
        ' no casing and no extended horns has no screen post either.
        If screenPostThickness < 0.25 Or screenPostThickness > 1.125 Then
          screenPostThickness = 0
        End If
        If cpq_ExteriorCasingAccessories = "No Casing" And cpq_ExtendedHorns = "No" Then
          screenPostThickness = 0
        End If

        'Nosing quantity
        Dim nosingQty As Single = 0
        ' Order matters here. The casing, horn and series test sets 1. Thick screen posts or a
        ' back band raise it to 2. No casing with no horns resets it to 0. The listed casing codes
        ' then force 2 even after that reset. In the running example (BU864, post 0.5625) the
        ' result is 2.
        If (cpq_ExteriorCasingAccessories <> "No Casing" Or cpq_ExtendedHorns <> "No") And (Not cpq_IsClassicDoor) And cpq_CladProfile <> "Yes" Then
          nosingQty = 1
        End If
        If screenPostThickness > 0.75 And xtJambDepth < 8 Then
          nosingQty = 2
        End If
        If screenPostThickness > 0.8125 And xtJambDepth >= 8 Then
          nosingQty = 2
        End If
        If (cpq_BackBand = "Yes" Or cpq_BackBand.Contains("BU905")) AndAlso (screenPostThickness <> 0 And xtJambDepth <> 8.9375 And xtJambDepth <> 10.375) Then
          nosingQty = 2
        End If
        If cpq_ExteriorCasingAccessories = "No Casing" And cpq_ExtendedHorns = "No" Then
          nosingQty = 0
        End If
        If cpq_ExteriorCasingAccessories.Contains("BU864") Or cpq_ExteriorCasingAccessories.Contains("B842") Or cpq_ExteriorCasingAccessories.Contains("BU865") Or cpq_ExteriorCasingAccessories.Contains("BU866") Then
          nosingQty = 2
        End If

        'get the length of the nosing
        Dim nosingCutLengthL As Single = Rat
        Dim nosingCutLengthR As Single = Lat
        If cpq_ExtendedHorns <> "No" And cpq_ExtendedHorns <> "" Then
          If cpq_ExtendedHorns.Contains("6") Then
            nosingCutLengthL += 6
            nosingCutLengthR += 6
          End If
          If cpq_CustomWidthNum > 0 Then
            nosingCutLengthL += cpq_CustomWidthNum
            nosingCutLengthR += cpq_CustomWidthNum
          End If
        End If

        'notch of the nosing
        Dim notchThickness As String = GeneralMath.ConvertDecimalToFraction(screenPostThickness, 0.0625F, GeneralMath.RoundDirection.Nearest) & """"
        Dim notchLength As String = GeneralMath.ConvertDecimalToFraction(nosingCutLengthL, 0.0625F, GeneralMath.RoundDirection.Nearest) & """"
        If nosingCutLengthL <> nosingCutLengthR Then
          notchLength = notchLength & " + " & GeneralMath.ConvertDecimalToFraction(nosingCutLengthR, 0.0625F, GeneralMath.RoundDirection.Nearest) & """"
        End If
        Dim notchSize As String = ""
        If screenPostThickness <> 0 Then
          notchSize = notchLength & " X " & notchThickness
        End If
        Dim auxLookupValue As String = "No"
        ' This flag only changes the wood end plug counts. It is "Yes" strictly between jamb
        ' depths of 4.625 and 5.8125.
        If xtJambDepth > 4.625 And xtJambDepth < 5.8125 Then
          auxLookupValue = "Yes"
        End If

        Dim partForUnits As String = ""
        ' The Visual Indicators of run windows whose StartY is exactly 0 are joined with ", ",
        ' e.g. "A, B". The string is written as Part For Units on the nosings and the pine
        ' threshold base.
        For Each sillseg_SearchHorn As WeltaRia.AWindow In sillSegWindows
          If sillseg_SearchHorn.StartY = 0 Then
            If partForUnits <> "" Then
              partForUnits &= ", "
            End If
            partForUnits &= sillseg_SearchHorn.VisualIndicator
          End If
        Next

        'screen option of each aligned unit
        Dim aryScreen As New List(Of Boolean)
        For Each sillWin As WeltaRia.AWindow In sillSegWindows
          Dim win_Screen As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(sillWin, "Hardware-Accessories", "Screen")
          Dim win_ScreenTrack As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(sillWin, "Hardware-Accessories", "Screen Track")
          Dim win_CallWidth As String = ""
          If Not sillWin.Dimensions("Call Width") Is Nothing AndAlso Not sillWin.Dimensions("Call Width").CurrentAnswer Is Nothing Then
            win_CallWidth = sillWin.Dimensions("Call Width").CurrentAnswer.DisplayName
          End If
          Dim win_PanelQty As Single = 0
          If Not sillWin.ParentWindowset Is Nothing AndAlso Not sillWin.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
            win_PanelQty = sillWin.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
          End If
          Dim win_IsAllStat As Boolean = CSSharedFunctions.CC_IsAllStat(sillWin)
          ' With And binding tighter than Or, the remodel call width counts only for multi-panel
          ' units that are not all-stationary. Any sliding screen, a screen track or a swinging
          ' screen marks the unit as screened by itself.
          If win_Screen.Contains("Sliding Screen") Or win_ScreenTrack = "Yes" Or win_CallWidth.Contains("Remod") And win_PanelQty > 1 And Not win_IsAllStat Or win_Screen = "Swinging Screen" Then
            aryScreen.Add(True)
          Else
            aryScreen.Add(False)
          End If
        Next

        ' When both flags end up True, the run mixes screened and unscreened units, and the top
        ' screen nosing is split per group below.
        Dim bAnyScreened As Boolean = False
        Dim bAnyUnscreened As Boolean = False
        For Each isScreened As Boolean In aryScreen
          If isScreened Then
            bAnyScreened = True
          Else
            bAnyUnscreened = True
          End If
        Next

        '***Weep Sill Nosings***
        Dim nosingIndex As Integer = CInt(nosingCount)
        ' The counter runs from nosingCount down to 1. A BU679 piece uses two positions, so 3
        ' nosings can produce BU679 followed by B1016. The topmost position becomes the screen
        ' nosing B1014 when any unit in the run is screened.
        Do While nosingIndex > 0
          seg_Choice = "Weep Sill Nosing"
          seg_PartNo = "B1016"
          If nosingIndex = nosingCount AndAlso bAnyScreened Then
            seg_Choice = "Weep Sill Screen Nosing"
            seg_PartNo = "B1014"
          ElseIf nosingIndex >= 3 And ((nosingIndex - 1) Mod 2 = 0 Or nosingIndex - nosingQty >= 2) And cpq_DoorSillColor <> "Clear Anodized" And Not (nosingIndex = 3 And screenPostThickness <> 0 And nosingQty = 2 Or nosingIndex Mod 2 = 0) Then
            seg_PartNo = "BU679"
          End If
          ' The decrement happens before the length rules, so the extra-nosing test below compares
          ' nosingQty with the positions still remaining.
          nosingIndex = nosingIndex - 1
          If seg_PartNo = "BU679" Then
            nosingIndex = nosingIndex - 1
          End If
          seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , DoorSillColor_Color, seg_Orientation)
          ' Nosing instructions are rebuilt on every pass because the list is consumed by the
          ' create call, or cleared, at the end of each pass.
          instructionList.Add(New MultilevelBomInstruction("1174W - Swing Door Sill Assembly", "10 Metal"))
          instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
          instructionList.Add(New MultilevelBomInstruction("Color", DoorSillColor_Color))
          instructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))

          'check if extension jamb is added to mullseries
          Dim nosingSegWindows As New WeltaRia.WindowList
          ' The run is fetched again with no mull slots and False flags. Only its window count and
          ' order are used, to decide whether narrow mulls count toward this door.
          GetExteriorDoorAlignedAtSill_FieldAndFactoryMulled(oWindow, nosingSegWindows, Nothing, Nothing, False, False, False, False)

          Dim leftDoorOffset As Single = 0
          ' A left mull wider than 0.25 contributes half its width. A narrower one counts in full
          ' only when the run has three windows with this door in the middle. The offset stays 0
          ' when there is no left horn.
          If Not addMulled Is Nothing Then
            If bAddLeftHorn = True Then
              If addMulled.Width <= 0.25 Then
                If nosingSegWindows.Count = 3 AndAlso nosingSegWindows(1) Is oWindow Then
                  leftDoorOffset = addMulled.Width
                End If
              Else
                leftDoorOffset = addMulled.Width / 2
              End If
            End If
          End If

          Dim rightDoorOffset As Single = 0
          ' The right side mirrors the left. A narrow mull counts in full unless the run is three
          ' windows starting at this door, and a wider one contributes half its width.
          If Not addMulled2 Is Nothing Then
            If bAddRightHorn = True Then
              If addMulled2.Width <= 0.25 Then
                If nosingSegWindows.Count <> 3 OrElse nosingSegWindows(0) IsNot oWindow Then
                  rightDoorOffset = addMulled2.Width
                End If
              Else
                rightDoorOffset = addMulled2.Width / 2
              End If
            End If
          End If
          ' A side with no mull offset loses 1/16. For example, a frame width of 72.5 with no
          ' offsets gives 72.375.
          seg_Length = overall_FrameWidth + leftDoorOffset + rightDoorOffset
          If leftDoorOffset = 0 Then
            seg_Length = seg_Length - 0.0625
          End If
          If rightDoorOffset = 0 Then
            seg_Length = seg_Length - 0.0625
          End If
          ' The last nosingQty positions are the extra nosings. They are cut to the unit width
          ' plus any horns and mull offsets and carry the notch. In the BU864 example, the first
          ' B1016 is 72.375 long and the next two take the unit width.
          If nosingQty > 0 And nosingQty > nosingIndex Then 'there are extra nosings
            seg_Length = overall_UnitWidth
            If cpq_ExtendedHorns <> "No" And cpq_ExtendedHorns <> "" And (bAddLeftMulledWindowSill Or bAddRightMulledWindowSill) Then
              instructionList.Add(New MultilevelBomInstruction("Extended Horns", cpq_ExtendedHorns))
              If cpq_ExtendedHorns <> "Custom" And bAddLeftMulledWindowSill Then
                seg_Length += 6
              End If
              If cpq_ExtendedHorns <> "Custom" And bAddRightMulledWindowSill Then
                seg_Length += 6
              End If
              If cpq_CustomExtWidth <> "" Then
                instructionList.Add(New MultilevelBomInstruction("Custom Extended Horns Size", cpq_CustomExtWidth))
                instructionList.Add(New MultilevelBomInstruction("Extended Horns", cpq_ExtendedHorns & " " & cpq_CustomExtWidth))
                If bAddLeftMulledWindowSill Then
                  seg_Length += cpq_CustomWidthNum
                End If
                If bAddRightMulledWindowSill Then
                  seg_Length += cpq_CustomWidthNum
                End If
              End If
            End If

            ' A single extra nosing that ends up as BU679 at the last position has its notch
            ' deepened by one nosing width. For example, a post of 0.5625 becomes a notch of 2.
            If nosingQty = 1 And nosingIndex = 0 And seg_PartNo = "BU679" Then
              notchThickness = GeneralMath.ConvertDecimalToFraction(CSng(screenPostThickness + 1.4375), 0.0625F, GeneralMath.RoundDirection.Nearest) & """"
              If screenPostThickness <> 0 Then
                notchSize = notchLength & " X " & notchThickness
              End If
            End If

            ' The mull offsets are added after the horns, so a mulled side gets both.
            seg_Length += leftDoorOffset + rightDoorOffset
            instructionList.Add(New MultilevelBomInstruction("Notch", notchSize))
            seg_Desc &= " " & notchSize
          End If

          instructionList.Add(New MultilevelBomInstruction("Part For Units", partForUnits))
          ' The split only happens for the screen nosing when screened and unscreened units are
          ' both present. Otherwise the nosing is one piece.
          If seg_PartNo = "B1014" AndAlso bAnyScreened And bAnyUnscreened And sillSegWindows.Count = aryScreen.Count Then
            'split the nosing between screened and not screened units
            Dim nosingStartX As Single = 0
            ' The run is walked left to right, and a piece is closed at every change of screen
            ' state and at the last window. Windows at 0–36 (screened) and 36.5–72.5 (unscreened)
            ' with end lengths of 1 give a screened piece from -1 to 36.25 and a plain piece from
            ' 36.25 to 73.5.
            Dim nosingEndX As Single = 0
            Dim append As Boolean = True
            For sgD As Integer = 0 To sillSegWindows.Count - 1
              Dim tempAppendOption As Boolean = False
              If sgD = sillSegWindows.Count - 1 Then
                tempAppendOption = True
              ElseIf Not aryScreen(sgD) = aryScreen(sgD + 1) Then
                tempAppendOption = True
              End If

              If sgD = 0 Then
                nosingStartX = sillSegWindows(sgD).StartX - nosingCutLengthL
              End If
              If tempAppendOption = True Then
                nosingEndX = sillSegWindows(sgD).EndX
                If sgD = sillSegWindows.Count - 1 Then
                  nosingEndX = sillSegWindows(sgD).EndX + nosingCutLengthR
                Else
                  ' Between two units, the cut falls halfway across the gap that separates them.
                  nosingEndX += ((sillSegWindows(sgD + 1).StartX - sillSegWindows(sgD).EndX) / 2)
                End If
                If aryScreen(sgD) = True Then
                  seg_Choice = "Weep Sill Screen Nosing"
                  seg_PartNo = "B1014"
                Else
                  seg_Choice = "Weep Sill Nosing"
                  seg_PartNo = "B1016"
                End If

                ' The piece length is passed through GeneralMath with a 0.015 step and Nearest
                ' rounding before it is written.
                Dim cutLength As Single = GeneralMath.Round(nosingEndX - nosingStartX, 0.015F, GeneralMath.RoundDirection.Nearest)
                instructionList.Add(New MultilevelBomInstruction("Cut Length", cutLength))
                seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , DoorSillColor_Color, seg_Orientation)
                Dim newInstList As New MultilevelBomInstructionList
                ' The shared list is copied with every Cut Length replaced by this piece's length.
                ' The notch and horn entries are kept only when the piece is emitted at the first
                ' or last window index. Every other entry is copied unchanged.
                For Each ins As MultilevelBomInstruction In instructionList
                  'Handle Cut Length
                  Select Case ins.Name
                    Case "Cut Length"
                      newInstList.Add(New MultilevelBomInstruction("Cut Length", cutLength))
                    Case "Notch"
                      If sgD = 0 Or sgD = sillSegWindows.Count - 1 Then
                        newInstList.Add(New MultilevelBomInstruction("Notch", notchSize))
                      End If
                    Case "Custom Extended Horns Size"
                      If sgD = 0 Or sgD = sillSegWindows.Count - 1 Then
                        newInstList.Add(New MultilevelBomInstruction("Custom Extended Horns Size", cpq_CustomExtWidth))
                      End If
                    Case "Extended Horns"
                      If sgD = 0 Or sgD = sillSegWindows.Count - 1 Then
                        newInstList.Add(New MultilevelBomInstruction("Extended Horns", cpq_ExtendedHorns & " " & cpq_CustomExtWidth))
                      End If
                    Case Else
                      newInstList.Add(New MultilevelBomInstruction(ins.Name, ins.Value))
                  End Select
                Next
                CreatePartByLookup(oAssembly, "Aluminum Extrusion", seg_PartNo, seg_PartNo, seg_Desc, 1, DoorSillColor_Color, seg_Choice, productSequenceCode, newInstList)

                If sgD < sillSegWindows.Count - 1 Then
                  ' The next piece starts at the middle of the gap after the window that closed
                  ' this one.
                  nosingStartX = sillSegWindows(sgD + 1).StartX
                  nosingStartX -= ((sillSegWindows(sgD + 1).StartX - sillSegWindows(sgD).EndX) / 2)
                End If
              End If
            Next
            ' In the split case the shared list was only copied and never handed to a create call,
            ' so it is emptied here before the next part.
            instructionList.Clear()
          Else
            instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
            CreatePartByLookup(oAssembly, "Aluminum Extrusion", seg_PartNo, seg_PartNo, seg_Desc, 1, DoorSillColor_Color, seg_Choice, productSequenceCode, instructionList)
          End If
        Loop

        '***Weep Sill Nosing Cap***
        bAddSill = True
        If oWindow.LeftMulls.Count > 0 Then
          For Each oMull As WeltaRia.Mull In oWindow.LeftMulls
            If oMull.MullType = WeltaRia.MullTypes.FactoryMull Or oMull.MullType = WeltaRia.MullTypes.FieldMull Then

              For Each oWin As WeltaRia.AWindow In oMull.LeftWindows
                If CommonConstants.SinglesAreEqual(oWin.StartY, oWindow.StartY) Then
                  If CSSharedFunctions.CC_IsExteriorDoor(oWin) Then
                    bAddSill = False
                    Exit For
                  End If
                End If
              Next
            End If
            If bAddSill = False Then
              Exit For
            End If
          Next
        End If
        If bAddSill = True Then
          GetExteriorDoorAlignedAtSill_FieldAndFactoryMulled(oWindow, sillSegWindows, addMulled, addMulled2, bAddLeftHorn, bAddRightHorn, bAddLeftMulledWindowSill, bAddRightMulledWindowSill)
          segParts_StartX = sillSegWindows(0).StartX
          segParts_EndX = sillSegWindows(sillSegWindows.Count - 1).EndX

          Dim visual_Indicator As String = ""
          Dim LooseParts As Boolean = False
          Dim countUnits As Integer = 0
          For Each sillseg_SearchHorn As WeltaRia.AWindow In sillSegWindows
            If sillseg_SearchHorn.StartY = 0 Then
              If visual_Indicator <> "" Then
                visual_Indicator &= ", "
              End If
              visual_Indicator &= sillseg_SearchHorn.VisualIndicator
              countUnits += 1
            End If
          Next
          ' Sill parts are marked loose only for field-mulled doors whose run has more than one
          ' unit at StartY 0.
          If countUnits > 1 Then
            LooseParts = True
          End If

          overall_FrameWidth = segParts_EndX - segParts_StartX
          overall_UnitWidth = overall_FrameWidth
          If bAddLeftMulledWindowSill And Not (cpq_ExteriorCasingAccessories = "No Casing" Or cpq_ExteriorCasingAccessories = "") Then
            overall_UnitWidth += Rat
          End If
          If bAddRightMulledWindowSill And Not (cpq_ExteriorCasingAccessories = "No Casing" Or cpq_ExteriorCasingAccessories = "") Then
            overall_UnitWidth += Lat
          End If

          seg_Choice = "Weep Sill Nosing Cap"
          seg_PartNo = "B1018"
          seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , DoorSillColor_Color, seg_Orientation)
          instructionList.Add(New MultilevelBomInstruction("1174W - Swing Door Sill Assembly", "10 Metal"))
          instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
          instructionList.Add(New MultilevelBomInstruction("Color", DoorSillColor_Color))
          instructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))
          seg_Length = overall_UnitWidth
          ' The cap takes the unit width, less 1/8 when there is no casing or a clad profile and
          ' no horns. Each flagged side then adds 6 for standard horns, or the custom size when
          ' one is given.
          If (cpq_ExteriorCasingAccessories = "No Casing" Or cpq_CladProfile = "Yes") And (cpq_ExtendedHorns = "No" Or cpq_ExtendedHorns = "") Then
            seg_Length = overall_UnitWidth - 0.125
          End If
          If cpq_ExtendedHorns <> "No" And cpq_ExtendedHorns <> "" And (bAddLeftMulledWindowSill Or bAddRightMulledWindowSill) Then
            instructionList.Add(New MultilevelBomInstruction("Extended Horns", cpq_ExtendedHorns))
            If cpq_ExtendedHorns <> "Custom" And bAddLeftMulledWindowSill Then
              seg_Length += 6
            End If
            If cpq_ExtendedHorns <> "Custom" And bAddRightMulledWindowSill Then
              seg_Length += 6
            End If
            If cpq_CustomExtWidth <> "" Then
              instructionList.Add(New MultilevelBomInstruction("Custom Extended Horns Size", cpq_CustomExtWidth))
              instructionList.Add(New MultilevelBomInstruction("Extended Horns", cpq_ExtendedHorns & " " & cpq_CustomExtWidth))
              If bAddLeftMulledWindowSill Then
                seg_Length += cpq_CustomWidthNum
              End If
              If bAddRightMulledWindowSill Then
                seg_Length += cpq_CustomWidthNum
              End If
            End If
          End If
          instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
          instructionList.Add(New MultilevelBomInstruction("Part For Units", visual_Indicator))
          If CSSharedFunctions.CC_IsFieldMull(oWindow) Then
            If LooseParts Then
              instructionList.Add(New MultilevelBomInstruction("Loose Sill Parts", "Yes"))
            End If
          End If
          CreatePartByLookup(oAssembly, "Aluminum Extrusion", seg_PartNo, seg_PartNo, seg_Desc, 1, DoorSillColor_Color, seg_Choice, productSequenceCode, instructionList)
        End If

        '***Pine End Plug Weep Sill Nosing***
        Dim endPlugExtra As Single = 0
        Dim endPlugNeed As Single = 0
        Dim woodEndPlugQty As Single = 2
        Dim endPlugQty As Single = 2
        ' Only the extra nosings get wood plugs. The rest need hardware plugs. In the BU864
        ' example, 3 nosings with 2 extra give 1 hardware pair and 2 wood pairs.
        If nosingCount > 0 And nosingQty > 0 Then
          endPlugNeed = nosingCount - nosingQty
          endPlugExtra = nosingQty
        End If
        If nosingCount > 0 Then
          ' Mid-depth jambs keep 2 wood plugs and double them to 4 when any extra nosing exists.
          ' Jambs up to 4.625 keep 2. Deeper jambs use two plugs per nosing of each kind, so the
          ' example above gives 2 hardware and 4 wood plugs.
          If auxLookupValue = "Yes" Then
            woodEndPlugQty = woodEndPlugQty
            If endPlugExtra > 0 Then
              woodEndPlugQty *= 2
            End If
          ElseIf xtJambDepth <= 4.625 Then
            woodEndPlugQty = woodEndPlugQty
          Else
            If endPlugNeed > 0 Then
              endPlugQty = endPlugNeed * 2
            End If
            If endPlugExtra > 0 Then
              woodEndPlugQty = endPlugExtra * 2
            End If
          End If

          '****End Plug Weep Sill Nosing Left****
          instructionList.Add(New MultilevelBomInstruction("Profile", "2748"))
          instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
          instructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
          ' Each side's wood plugs are split evenly. A short end of 2.75 or less takes the 3-long
          ' plug, and a longer end takes the 12-long plug.
          If nosingCutLengthL <= 2.75 Then
            instructionList.Add(New MultilevelBomInstruction("Cut Length", 3))
            CreatePartByLookup(oAssembly, "Wood Part", "2748", "2023581", "Wood End Plug Weep Sill Nosing", woodEndPlugQty / 2, "", "End Plug Weep Sill Nosing", productSequenceCode, instructionList)
          Else
            instructionList.Add(New MultilevelBomInstruction("Cut Length", 12))
            CreatePartByLookup(oAssembly, "Wood Part", "2748", "2065861", "Wood End Plug Weep Sill Nosing", woodEndPlugQty / 2, "", "End Plug Weep Sill Nosing", productSequenceCode, instructionList)
          End If

          '****End Plug Weep Sill Nosing Right****
          instructionList.Add(New MultilevelBomInstruction("Profile", "2748"))
          instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
          instructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
          If nosingCutLengthR <= 2.75 Then
            instructionList.Add(New MultilevelBomInstruction("Cut Length", 3))
            CreatePartByLookup(oAssembly, "Wood Part", "2748", "2023581", "Wood End Plug Weep Sill Nosing", woodEndPlugQty / 2, "", "End Plug Weep Sill Nosing", productSequenceCode, instructionList)
          Else
            instructionList.Add(New MultilevelBomInstruction("Cut Length", 12))
            CreatePartByLookup(oAssembly, "Wood Part", "2748", "2065861", "Wood End Plug Weep Sill Nosing", woodEndPlugQty / 2, "", "End Plug Weep Sill Nosing", productSequenceCode, instructionList)
          End If
        End If

        '****End Plug Weep Sill Nosing for extra units****
        Dim oSMG As MullHelpers.SubMullGroup
        ' Each factory or field mull in the sub-mull group adds one wood plug per nosing. For
        ' example, 3 nosings and 2 mulls give 6 more 12-long plugs.
        oSMG = MullHelpers.GetSMGFromWindow(oWindow)
        Dim mullCount As Integer = 0
        For Each oSubMull As WeltaRia.Mull In oSMG.Mulls
          If oSubMull.MullType = WeltaRia.MullTypes.FactoryMull Or oSubMull.MullType = WeltaRia.MullTypes.FieldMull Then
            mullCount += 1
          End If
        Next
        If mullCount > 0 AndAlso nosingCount > 0 Then
          seg_Qty = nosingCount * mullCount
          instructionList.Add(New MultilevelBomInstruction("Profile", "2748"))
          instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
          instructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
          instructionList.Add(New MultilevelBomInstruction("Cut Length", 12))
          CreatePartByLookup(oAssembly, "Wood Part", "2748", "2065861", "Wood End Plug Weep Sill Nosing", seg_Qty, "", "End Plug Weep Sill Nosing", productSequenceCode, instructionList)
        End If

        '****End Plug*****
        If nosingCount > 0 Then
          instructionList.Add(New MultilevelBomInstruction("Profile", "BHDTD"))
          instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
          instructionList.Add(New MultilevelBomInstruction("Part Class", "Hardware"))
          ' The hardware plug count is endPlugQty, which stays 2 unless the deep-jamb rule above
          ' replaced it.
          CreatePartByLookup(oAssembly, "Hardware", "BHDTD", "5021890", "End Plug Weep Sill Nosing", endPlugQty, "", "End Plug Weep Sill Nosing", productSequenceCode, instructionList)
        End If

        '***Pine Threshold Base***
        seg_Choice = "Threshold Base"
        ' A 2 1/4" frame uses 2741 instead of 2735. The base spans the frame width, but any field
        ' mull in the sub-mull group switches it to the segment CompLength and drops Part For
        ' Units.
        seg_PartNo = "2735"
        If cpq_FrameThickness = "2 1/4""" Then
          seg_PartNo = "2741"
        End If
        seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, "Pine", , seg_Orientation)
        seg_Length = overall_FrameWidth

        Dim intMulledHorn As Integer = 0
        For Each rtMull As WeltaRia.Mull In oSMG.Mulls
          If rtMull.MullType = WeltaRia.MullTypes.FieldMull Then
            intMulledHorn += 1
          End If
        Next
        If intMulledHorn > 0 Then
          seg_Length = oSeg.CompLength
        End If

        instructionList.Add(New MultilevelBomInstruction("1174W - Swing Door Sill Assembly", "20 Wood"))
        instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        instructionList.Add(New MultilevelBomInstruction("Frame Species", cpq_FrameSpecies))
        instructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
        instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
        If (sillSegWindows.Count > 1 And intMulledHorn = 0) Then
          instructionList.Add(New MultilevelBomInstruction("Part For Units", partForUnits))
        End If
        CreatePartByLookup(oAssembly, "Wood Part", seg_PartNo, seg_PartNo, seg_Desc, 1, "", seg_Choice, productSequenceCode, instructionList)
      End If

      '***Left Threshold Base******
      instructionList.Add(New MultilevelBomInstruction("Profile", "BHDTD"))
      instructionList.Add(New MultilevelBomInstruction("Part Orientation", "Left"))
      instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
      instructionList.Add(New MultilevelBomInstruction("Part Class", "Hardware"))
      CreatePartByLookup(oAssembly, "Hardware", "BHDTD", "5022080", "End Plug Weep Sill Base Left", 1, "", "End Plug Weep Sill Base", productSequenceCode, instructionList)

      '***Right Threshold Base******
      instructionList.Add(New MultilevelBomInstruction("Profile", "BHDTD"))
      instructionList.Add(New MultilevelBomInstruction("Part Orientation", "Right"))
      instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
      instructionList.Add(New MultilevelBomInstruction("Part Class", "Hardware"))
      CreatePartByLookup(oAssembly, "Hardware", "BHDTD", "5022420", "End Plug Weep Sill Base Right", 1, "", "End Plug Weep Sill Base", productSequenceCode, instructionList)

      '****End Cap Weep Sill Nosing Cap****
      If cpq_IsUltraDoor And cpq_ExteriorCasingAccessories = "No Casing" Or cpq_IsClassicDoor Or cpq_CladProfile = "Yes" Then
        seg_Qty = 2
        If cpq_IsUltraDoor And xtJambDepth > 6.5 Or (cpq_IsClassicDoor Or cpq_CladProfile = "Yes") And xtJambDepth > 5.0625 Then
          seg_Qty = 4
        End If
        instructionList.Add(New MultilevelBomInstruction("Profile", "BHDTD"))
        instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        instructionList.Add(New MultilevelBomInstruction("Part Class", "Hardware"))
        CreatePartByLookup(oAssembly, "Hardware", "BHDTD", "5006380", "End Cap Weep Sill Nosing", seg_Qty, "", "End Cap Weep Sill Nosing", productSequenceCode, instructionList)
      End If

      '***Shelter Plank***
      If iQty_Panels > intSillQty Then
        seg_Choice = "Threshold"
        seg_PartNo = "2645"
        If cpq_FrameThickness = "2 1/4""" Then
          seg_PartNo = "2742"
        End If
        seg_Qty = iQty_Panels - intSillQty
        If cpq_IsFrenchHinged Then
          seg_Qty = 1
        End If

        seg_Length = 0
        If iQty_Panels = 1 Then
          seg_Length = oSeg.CompLength - 1.546875
        ElseIf cpq_IsFrenchHinged And iQty_Panels = 2 Then
          seg_Length = oSeg.CompLength - 1.5
        ElseIf cpq_IsFrenchHinged And iQty_Panels = 3 Then
          seg_Length = (oSeg.CompLength - 1.71875) / 3 * 2
        ElseIf cpq_IsFrenchHinged And iQty_Panels = 4 Then
          seg_Length = (oSeg.CompLength - 1.96875) / 4 * 2
        Else
          seg_Length = sillWindow_Width + 0.265625
        End If

        'Modify Panel Width
        If isModifyPanelWidth = True Then
          seg_Qty = 1
          seg_Length = oSeg.CompLength
        End If

        seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, cpq_bc_ColorSpecies, , seg_Orientation)
        instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        instructionList.Add(New MultilevelBomInstruction("Frame Species", cpq_FrameSpecies))
        instructionList.Add(New MultilevelBomInstruction("Species", cpq_bc_ColorSpecies))
        instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
        ' Primed and K-Kron2 interiors order the plank as Unfinished. Any other finish type is
        ' passed through as the color.
        If cpq_FrameInteriorFinishType.Contains("Primed") Or cpq_FrameInteriorFinishType = "K-Kron2" Then
          instructionList.Add(New MultilevelBomInstruction("Color", "Unfinished"))
        Else
          instructionList.Add(New MultilevelBomInstruction("Color", cpq_FrameInteriorFinishType))
        End If
        CreatePartByLookup(oAssembly, "Wood Part", seg_PartNo, seg_PartNo, seg_Desc, seg_Qty, "", seg_Choice, productSequenceCode, instructionList)
      End If

    ElseIf cpq_DoorSill.Contains("Adjustable") And cpq_Operation = "Inswing" Then
      '***Adjustable Sill***
      seg_Choice = "Adjustable Sill"
      ' The adjustable sill and, with a sliding screen, its screen post are geometric parts. Their
      ' length comes from the segment and the comp settings set just before each create.
      seg_PartNo = "B1112"
      seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , cpq_DoorSillColor, seg_Orientation)
      instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
      instructionList.Add(New MultilevelBomInstruction("Color", cpq_DoorSillColor))
      instructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))
      CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(1.0F, , , , , -0.75F, , -0.75F, , , , , , , , , , , "SL", , , , seg_CompSetting)
      CSSharedFunctions.CreatePartGeoBOM_CreatePart(seg_Desc, seg_PartNo, "Aluminum Extrusion", seg_Choice, 0, seg_CompSetting, oWindow, oAssembly, oSegs, oSeg, instructionList)

      If cpq_Screen.Contains("Sliding Screen") Then
        '***Screen Post***
        seg_Choice = "Screen Post"
        seg_PartNo = "B1070"
        seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , cpq_DoorSillColor, seg_Orientation)
        instructionList.Add(New MultilevelBomInstruction("Color", cpq_DoorSillColor))
        instructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))
        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.283F, , , , , -1.875F, , -1.875F, , , , , , , , , , , "SL", , , , seg_CompSetting)
        CSSharedFunctions.CreatePartGeoBOM_CreatePart(seg_Desc, seg_PartNo, "Aluminum Extrusion", seg_Choice, 0, seg_CompSetting, oWindow, oAssembly, oSegs, oSeg, instructionList)
      End If
      ' Unlike the weep sill nosings, this check counts both factory and field mulls to the left.
      Dim bAddSill As Boolean = True
      If oWindow.LeftMulls.Count > 0 Then
        For Each oMull As WeltaRia.Mull In oWindow.LeftMulls
          If oMull.MullType = WeltaRia.MullTypes.FactoryMull Or oMull.MullType = WeltaRia.MullTypes.FieldMull Then

            For Each oWin As WeltaRia.AWindow In oMull.LeftWindows
              If CommonConstants.SinglesAreEqual(oWin.StartY, oWindow.StartY) Then
                If CSSharedFunctions.CC_IsExteriorDoor(oWin) Then
                  bAddSill = False
                  Exit For
                End If
              End If
            Next
          End If
          If bAddSill = False Then
            Exit For
          End If
        Next
      End If
      If bAddSill = True Then
        ' The trailing separator is trimmed after the loop, which gives the same ", " joined list
        ' as in the weep sill branch.
        Dim partForUnits As String = ""
        For Each sillseg_SearchHorn As WeltaRia.AWindow In sillSegWindows
          If sillseg_SearchHorn.StartY = 0 Then
            partForUnits = partForUnits & sillseg_SearchHorn.VisualIndicator & ", "
          End If
        Next
        If partForUnits.EndsWith(", ") Then
          partForUnits = partForUnits.Remove(partForUnits.Length - 2, 2)
        End If

        '***Nosings***
        seg_Choice = "Sill Nosing"
        ' Jambs up to 4.5625 use B1114, or B1115 with a back band. Jambs over 4.5625 and up to
        ' 5.25 use B1115 without a back band. Everything else, including 5.0 with a back band or
        ' any deeper jamb, uses B1116.
        If xtJambDepth <= 4.5625 And cpq_BackBand <> "Yes" Then
          seg_PartNo = "B1114"
        ElseIf xtJambDepth <= 4.5625 And cpq_BackBand = "Yes" Or xtJambDepth > 4.5625 And xtJambDepth <= 5.25 And cpq_BackBand <> "Yes" Then
          seg_PartNo = "B1115"
        Else
          seg_PartNo = "B1116"
        End If
        seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , DoorSillColor_Color, seg_Orientation)
        instructionList.Add(New MultilevelBomInstruction("1174W - Swing Door Sill Assembly", "10 Metal"))
        instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        instructionList.Add(New MultilevelBomInstruction("Color", DoorSillColor_Color))
        instructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))
        ' The nosing length is the unit width plus 6 per flagged side for standard horns, or the
        ' custom size per flagged side.
        seg_Length = overall_UnitWidth
        If cpq_ExtendedHorns <> "No" And cpq_ExtendedHorns <> "" And (bAddLeftMulledWindowSill Or bAddRightMulledWindowSill) Then
          instructionList.Add(New MultilevelBomInstruction("Extended Horns", cpq_ExtendedHorns))
          If cpq_ExtendedHorns <> "Custom" And bAddLeftMulledWindowSill Then
            seg_Length += 6
          End If
          If cpq_ExtendedHorns <> "Custom" And bAddRightMulledWindowSill Then
            seg_Length += 6
          End If
          If cpq_CustomExtWidth <> "" Then
            instructionList.Add(New MultilevelBomInstruction("Custom Extended Horns Size", cpq_CustomExtWidth))
            instructionList.Add(New MultilevelBomInstruction("Extended Horns", cpq_ExtendedHorns & " " & cpq_CustomExtWidth))
            If bAddLeftMulledWindowSill Then
              seg_Length += cpq_CustomWidthNum
            End If
            If bAddRightMulledWindowSill Then
              seg_Length += cpq_CustomWidthNum
            End If
          End If
        End If
        instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
        instructionList.Add(New MultilevelBomInstruction("Part For Units", partForUnits))
        CreatePartByLookup(oAssembly, "Aluminum Extrusion", seg_PartNo, seg_PartNo, seg_Desc, seg_Qty, DoorSillColor_Color, seg_Choice, productSequenceCode, instructionList)
      End If

    ElseIf cpq_DoorSill.StartsWith("Aluminum") And cpq_Operation = "Outswing" Then
      '***Sill Sub Base***
      seg_Choice = "Sill Sub Base"
      ' The outswing aluminum sill is built from geometric parts: a pine sub base, a filler for 2
      ' 1/4" frames, and a bumper sill whose part number also follows the frame thickness.
      seg_PartNo = "2771"
      seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, "Pine", , seg_Orientation)
      instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
      instructionList.Add(New MultilevelBomInstruction("Frame Species", cpq_FrameSpecies))
      instructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
      CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.96875F, , , , , , , , , , , , , , , , , , "SL", , , , seg_CompSetting)
      CSSharedFunctions.CreatePartGeoBOM_CreatePart(seg_Desc, seg_PartNo, "Wood Part", seg_Choice, 0, seg_CompSetting, oWindow, oAssembly, oSegs, oSeg, instructionList)

      If cpq_FrameThickness = "2 1/4""" Then
        '***Sill Filler Extension***
        seg_Choice = "Sill Filler Extension"
        seg_PartNo = "2701"
        seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, "Pine", , seg_Orientation)
        instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        instructionList.Add(New MultilevelBomInstruction("Frame Species", cpq_FrameSpecies))
        instructionList.Add(New MultilevelBomInstruction("Species", "Pine"))
        CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(0.96875F, , , , , , , , , , , , , , , , , , "SL", , , , seg_CompSetting)
        CSSharedFunctions.CreatePartGeoBOM_CreatePart(seg_Desc, seg_PartNo, "Wood Part", seg_Choice, 0, seg_CompSetting, oWindow, oAssembly, oSegs, oSeg, instructionList)
      End If

      '***Bumper Sill***
      seg_Choice = "Bumper Sill"
      seg_PartNo = "B1020"
      If cpq_FrameThickness = "2 1/4""" Then
        seg_PartNo = "B1017"
      End If
      seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , DoorSillColor_Color, seg_Orientation)
      instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
      instructionList.Add(New MultilevelBomInstruction("Color", DoorSillColor_Color))
      instructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))
      CSSharedFunctions.CreatePartGeoBOM_GetCompSettings(1.143F, , , , , , , , , , , , , , , , , , "SL", , , , seg_CompSetting)
      CSSharedFunctions.CreatePartGeoBOM_CreatePart(seg_Desc, seg_PartNo, "Aluminum Extrusion", seg_Choice, 0, seg_CompSetting, oWindow, oAssembly, oSegs, oSeg, instructionList)

      Dim bAddSill As Boolean = True
      If oWindow.LeftMulls.Count > 0 Then
        For Each oMull As WeltaRia.Mull In oWindow.LeftMulls
          If oMull.MullType = WeltaRia.MullTypes.FactoryMull Or oMull.MullType = WeltaRia.MullTypes.FieldMull Then

            For Each oWin As WeltaRia.AWindow In oMull.LeftWindows
              If CommonConstants.SinglesAreEqual(oWin.StartY, oWindow.StartY) Then
                If CSSharedFunctions.CC_IsExteriorDoor(oWin) Then
                  bAddSill = False
                  Exit For
                End If
              End If
            Next
          End If
          If bAddSill = False Then
            Exit For
          End If
        Next
      End If
      If bAddSill = True Then
        Dim partForUnits As String = ""
        Dim LooseParts As Boolean = False
        Dim countUnits As Integer = 0
        For Each sillseg_SearchHorn As WeltaRia.AWindow In sillSegWindows
          If sillseg_SearchHorn.StartY = 0 Then
            partForUnits = partForUnits & sillseg_SearchHorn.VisualIndicator & ", "
            countUnits += 1
          End If
        Next
        If countUnits > 1 Then
          LooseParts = True
        End If
        If partForUnits.EndsWith(", ") Then
          partForUnits = partForUnits.Remove(partForUnits.Length - 2, 2)
        End If

        '***Sill Nosing***
        seg_Choice = "Sill Nosing"
        seg_PartNo = "B1024"
        ' The listed casing codes or a back band of "Yes" switch the nosing to B1602.
        If cpq_ExteriorCasingAccessories.Contains("B842") Or cpq_ExteriorCasingAccessories.Contains("BU864") Or cpq_ExteriorCasingAccessories.Contains("BU865") Or cpq_ExteriorCasingAccessories.Contains("BU866") Or cpq_BackBand = "Yes" Then
          seg_PartNo = "B1602"
        End If
        seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , DoorSillColor_Color, seg_Orientation)
        instructionList.Add(New MultilevelBomInstruction("1174W - Swing Door Sill Assembly", "10 Metal"))
        instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        instructionList.Add(New MultilevelBomInstruction("Color", DoorSillColor_Color))
        instructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))
        seg_Length = overall_UnitWidth
        If cpq_ExtendedHorns <> "No" And cpq_ExtendedHorns <> "" And (bAddLeftMulledWindowSill Or bAddRightMulledWindowSill) Then
          instructionList.Add(New MultilevelBomInstruction("Extended Horns", cpq_ExtendedHorns))
          If cpq_ExtendedHorns <> "Custom" And bAddLeftMulledWindowSill Then
            seg_Length += 6
          End If
          If cpq_ExtendedHorns <> "Custom" And bAddRightMulledWindowSill Then
            seg_Length += 6
          End If
          If cpq_CustomExtWidth <> "" Then
            instructionList.Add(New MultilevelBomInstruction("Custom Extended Horns Size", cpq_CustomExtWidth))
            instructionList.Add(New MultilevelBomInstruction("Extended Horns", cpq_ExtendedHorns & " " & cpq_CustomExtWidth))
            If bAddLeftMulledWindowSill Then
              seg_Length += cpq_CustomWidthNum
            End If
            If bAddRightMulledWindowSill Then
              seg_Length += cpq_CustomWidthNum
            End If
          End If
        End If
        instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
        ' Part For Units is written only when the run spans more than one window.
        If sillSegWindows.Count > 1 Then
          instructionList.Add(New MultilevelBomInstruction("Part For Units", partForUnits))
        End If
        If CSSharedFunctions.CC_IsFieldMull(oWindow) Then
          If LooseParts Then
            instructionList.Add(New MultilevelBomInstruction("Loose Sill Parts", "Yes"))
          End If
        End If
        CreatePartByLookup(oAssembly, "Aluminum Extrusion", seg_PartNo, seg_PartNo, seg_Desc, 1, DoorSillColor_Color, seg_Choice, productSequenceCode, instructionList)
      End If

    ElseIf cpq_DoorSill = "ADA-compliant w/ Thermal Break" Or cpq_DoorSill = "ADA-compliant w/o Thermal Break" Then
      '***Handicap Sill***
      sillSegWindows = New WeltaRia.WindowList
      addMulled = Nothing
      addMulled2 = Nothing
      bAddLeftHorn = False
      bAddRightHorn = False
      seg_Choice = "Handicap Sill"
      GetAlignedAtSillPartInfo(oWindow, seg_Choice, sillSegWindows, addMulled, addMulled2, bAddLeftHorn, bAddRightHorn)

      ' Only the first window of the run emits the sill, so the other doors in the run add no sill
      ' part.
      If sillSegWindows.Count > 0 AndAlso oWindow Is sillSegWindows(0) Then 'check if this is the start window
        ' The part number stays "9999" when no rule below matches, e.g. an inswing sill without a
        ' thermal break.
        seg_PartNo = "9999"
        If cpq_Operation = "Inswing" Then
          If cpq_DoorSill = "ADA-compliant w/ Thermal Break" Then
            seg_PartNo = "B1105"
            ' Inswing thermal-break sills switch to B1106 from a jamb of 5.1875 when a listed
            ' casing code or a back band is present. Without those, they switch from a jamb of
            ' 6.5625.
            If xtJambDepth >= 5.1875 And (cpq_ExteriorCasingAccessories.Contains("BU865") Or cpq_ExteriorCasingAccessories.Contains("BU866") Or cpq_ExteriorCasingAccessories.Contains("B842") Or (cpq_ExteriorCasingAccessories.Contains("B822") And cpq_BackBand = "Yes") Or (cpq_ExteriorCasingAccessories.Contains("BU917") And cpq_BackBand.Contains("Yes")) Or cpq_BackBand = "Yes") Then
              seg_PartNo = "B1106"
            ElseIf xtJambDepth >= 6.5625 Then
              seg_PartNo = "B1106"
            End If
          End If
        ElseIf cpq_Operation = "Outswing" Then
          If cpq_DoorSill = "ADA-compliant w/ Thermal Break" Then
            seg_PartNo = "B1044"
          ElseIf cpq_DoorSill = "ADA-compliant w/o Thermal Break" Then
            seg_PartNo = "B1046"
          End If
        End If

        seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , DoorSillColor_Color, seg_Orientation)
        instructionList.Add(New MultilevelBomInstruction("1174W - Swing Door Sill Assembly", "10 Metal"))
        instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        instructionList.Add(New MultilevelBomInstruction("Part For Units", GetAlignedAtSillPartInfo_PartForUnits(sillSegWindows)))
        instructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))

        Dim sillCutBack As Single = 0.0F
        ' Standard horns add 6 to each unmulled end. "Cut Flush with Box" adds nothing. A cut-back
        ' answer of "1/2" gives -0.5. A custom size is added as a positive value.
        Select Case cpq_ExtendedHorns
          Case "6"" on Each Side"
            sillCutBack += 6.0F
          Case "Cut Flush with Box"
            sillCutBack = 0.0F
          Case "Cut Sill Nosing Back from Box"
            If cpq_SillNosingCutBack <> "" AndAlso IsNumeric(CommonConstants.Frac2Num(cpq_SillNosingCutBack)) Then
              sillCutBack = -CommonConstants.Frac2Num(cpq_SillNosingCutBack)
            End If
          Case "Custom"
            If cpq_CustomExtWidth <> "" AndAlso IsNumeric(CommonConstants.Frac2Num(cpq_CustomExtWidth)) Then
              sillCutBack += CommonConstants.Frac2Num(cpq_CustomExtWidth)
            End If
        End Select
        Lat_sillext = 0.0F
        Rat_sillext = 0.0F
        ' An unmulled end gets its tip-to-tip offset plus the cut back. A mulled end with a horn
        ' gets half a factory mull's width, or for a field mull wider than 0.5, half of its width
        ' minus 0.25. For example, 1.25 gives 0.5.
        If addMulled Is Nothing Then
          Dim offSettings_SillL As OffsetSettings
          offSettings_SillL = LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsetsWindow", New Object() {sillSegWindows(0).ParentWindowset, WeltaRia.TipToTipTypes.Frame, sillSegWindows(0)})
          Lat_sillext += offSettings_SillL.LeftSideOffset + sillCutBack
        Else
          If bAddLeftHorn = True Then
            If addMulled.MullType = WeltaRia.MullTypes.FieldMull Then
              If addMulled.Width > 0.5 Then
                Lat_sillext = (addMulled.Width - 0.25) / 2
              End If
            Else
              Lat_sillext = addMulled.Width / 2
            End If
          End If
        End If

        If addMulled2 Is Nothing Then
          Dim offSettings_SillR As OffsetSettings
          offSettings_SillR = LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "GetTipToTipOffsetsWindow", New Object() {sillSegWindows(sillSegWindows.Count - 1).ParentWindowset, WeltaRia.TipToTipTypes.Frame, sillSegWindows(sillSegWindows.Count - 1)})
          Rat_sillext += offSettings_SillR.RightSideOffset + sillCutBack
        Else
          If bAddRightHorn = True Then
            If addMulled2.MullType = WeltaRia.MullTypes.FieldMull Then
              If addMulled2.Width > 0.5 Then
                Rat_sillext = (addMulled2.Width - 0.25) / 2
              End If
            Else
              Rat_sillext = addMulled2.Width / 2
            End If
          End If
        End If

        ' The signed extensions are recorded before clamping, so a cut-back larger than the offset
        ' still appears as a negative value in the instructions.
        If Lat_sillext <> 0 Then
          instructionList.Add(New MultilevelBomInstruction("Extended Sill (LOSV)", Lat_sillext))
          instructionList.Add(New MultilevelBomInstruction("Extended Sill (LOSV) (Fractional Inches)", CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(Lat_sillext, 0.015625, GeneralMath.RoundDirection.Nearest)) & """"))
        End If

        If Rat_sillext <> 0 Then
          instructionList.Add(New MultilevelBomInstruction("Extended Sill (ROSV)", Rat_sillext))
          instructionList.Add(New MultilevelBomInstruction("Extended Sill (ROSV) (Fractional Inches)", CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(Rat_sillext, 0.015625, GeneralMath.RoundDirection.Nearest)) & """"))
        End If

        ' Negative extensions are clamped to 0 before the cut length is computed, so the sill is
        ' never cut shorter than the run's span.
        If Lat_sillext < 0 Then
          Lat_sillext = 0
        End If

        If Rat_sillext < 0 Then
          Rat_sillext = 0
        End If

        ' The sill covers the whole run plus both extensions. For example, a run from 0 to 72.5
        ' with extensions of 1 and 0.5 gives 74.
        seg_Length = sillSegWindows(sillSegWindows.Count - 1).EndX - sillSegWindows(0).StartX + Lat_sillext + Rat_sillext
        instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
        CreatePartByLookup(oAssembly, "Aluminum Extrusion", seg_PartNo, seg_PartNo, seg_Desc, 1, DoorSillColor_Color, seg_Choice, productSequenceCode, instructionList)
      End If

      '***Sill Bumper***
      If cpq_DoorSill = "ADA-compliant w/o Thermal Break" And cpq_Operation = "Outswing" Then
        seg_Choice = "Threshold Bumper"
        seg_PartNo = "B1047"
        seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , DoorSillColor_Color, seg_Orientation)
        instructionList.Add(New MultilevelBomInstruction("Color", DoorSillColor_Color))
        instructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))
        seg_Length = 0
        ' Bumpers are sized per panel like the weep sill covers: one for a single panel or a
        ' French pair, otherwise (CompLength - 4.875) / 2 for two panels. Counts above three leave
        ' the length at 0.
        If iQty_Panels = 1 Then
          seg_Length = oSeg.CompLength - 3.125
        ElseIf cpq_IsFrenchHinged And iQty_Panels = 2 Then
          seg_Length = oSeg.CompLength - 3.125
        ElseIf iQty_Panels = 2 Then
          seg_Length = (oSeg.CompLength - 4.875) / 2
        ElseIf iQty_Panels = 3 Then
          seg_Length = (oSeg.CompLength - 6.625) / 3
        End If
        instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
        seg_Qty = iQty_Panels
        If cpq_IsFrenchHinged Then
          seg_Qty = 1
        End If
        CreatePartByLookup(oAssembly, "Aluminum Extrusion", seg_PartNo, seg_PartNo, seg_Desc, seg_Qty, DoorSillColor_Color, seg_Choice, productSequenceCode, instructionList)
        ' A French unit of 3 panels adds one bumper for the hinged pair, (CompLength - 6.625) / 3
        ' * 2 + 1.75.
        If cpq_IsFrenchHinged And iQty_Panels = 3 Then
          seg_Length = (oSeg.CompLength - 6.625) / 3 * 2 + 1.75

          '***Sill Bumper***
          seg_Choice = "Threshold Bumper"
          seg_PartNo = "B1047"
          seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , DoorSillColor_Color, seg_Orientation)
          instructionList.Add(New MultilevelBomInstruction("Color", DoorSillColor_Color))
          instructionList.Add(New MultilevelBomInstruction("Finish Type", DoorSillColor_FinishType))
          instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
          CreatePartByLookup(oAssembly, "Aluminum Extrusion", seg_PartNo, seg_PartNo, seg_Desc, 1, DoorSillColor_Color, seg_Choice, productSequenceCode, instructionList)
        End If
      End If

    ElseIf cpq_DoorSill.Contains("Edge Glue") Or cpq_DoorSill = "Oak" Or cpq_DoorSill = "Mahogany" Or cpq_DoorSill = "Custom Species Wood Sill" Then
      '***Edge Glue Wood Sill***
      Dim bAddSill As Boolean = True
      ' As with the weep sill nosings, only a factory-mulled exterior door directly to the left
      ' suppresses the wood sill.
      If oWindow.LeftMulls.Count > 0 Then
        For Each oMull As WeltaRia.Mull In oWindow.LeftMulls
          If oMull.MullType = WeltaRia.MullTypes.FactoryMull Then

            For Each oWin As WeltaRia.AWindow In oMull.LeftWindows
              If CommonConstants.SinglesAreEqual(oWin.StartY, oWindow.StartY) Then
                If CSSharedFunctions.CC_IsExteriorDoor(oWin) Then
                  bAddSill = False
                  Exit For
                End If
              End If
            Next
          End If
          If bAddSill = False Then
            Exit For
          End If
        Next
      End If
      If bAddSill = True Then
        '*******************SEARCH FRAME WITH OR WITHOUT VISUAL INDICATOR*******************
        Dim partForUnits As String = ""
        For Each sillseg_SearchHorn As WeltaRia.AWindow In sillSegWindows
          If sillseg_SearchHorn.StartY = 0 Then
            partForUnits = partForUnits & sillseg_SearchHorn.VisualIndicator & ", "
          End If
        Next
        If partForUnits.EndsWith(", ") Then
          partForUnits = partForUnits.Remove(partForUnits.Length - 2, 2)
        End If
        'for the inswing adjustable wood sill
        If cpq_Operation = "Inswing" Then
          Dim disLupVal As Single = 0.0F
          ' The first matching series and casing rule wins and sets the added depth. A Heritage
          ' door whose back band answer is neither "Yes" nor "No", or a door in none of the three
          ' series, keeps 0.
          If cpq_IsHerigateDoor And cpq_BackBand = "No" Then
            disLupVal = 1.0625F
          ElseIf cpq_IsHerigateDoor And cpq_BackBand = "Yes" Then
            disLupVal = 1.75F
          ElseIf cpq_IsClassicDoor Then
            disLupVal = 1.317F
          ElseIf cpq_IsUltraDoor And (cpq_ExteriorCasingAccessories.Contains("B820") Or cpq_ExteriorCasingAccessories.Contains("B821") Or cpq_ExteriorCasingAccessories.Contains("BU900")) Then
            disLupVal = 1.378F
          ElseIf cpq_IsUltraDoor And (cpq_ExteriorCasingAccessories.Contains("B842") Or cpq_ExteriorCasingAccessories.Contains("BU864")) Then
            disLupVal = 2.058F
          ElseIf cpq_IsUltraDoor And cpq_ExteriorCasingAccessories.Contains("BU917") Then
            disLupVal = 1.433F
          ElseIf cpq_IsUltraDoor And (cpq_ExteriorCasingAccessories.Contains("BU865") Or cpq_ExteriorCasingAccessories.Contains("BU866")) Then
            disLupVal = 2.06F
          ElseIf cpq_IsUltraDoor And cpq_ExteriorCasingAccessories.Contains("B8329") Then
            disLupVal = 2.183F
          ElseIf cpq_IsUltraDoor Then
            disLupVal = 1.308F
          End If
          ' The depth used here includes the B8329 reduction. For example, a Heritage door without
          ' a back band and a 4.5625 jamb gives 5.625, which selects 2794. Sums over 8.4375 keep
          ' "9999".
          Dim commonLen As Single = xtJambDepth_Sill + disLupVal
          seg_PartNo = "9999"
          seg_Choice = "Sill"
          If commonLen <= 5.8125 Then
            seg_PartNo = "2794"
          ElseIf commonLen <= 8.4375 Then
            seg_PartNo = "2790"
          End If

          seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, cpq_WeatherstripBumperSill, , seg_Orientation)
          instructionList.Add(New MultilevelBomInstruction("1174W - Swing Door Sill Assembly", "20 Wood"))
          instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
          instructionList.Add(New MultilevelBomInstruction("Species", cpq_WeatherstripBumperSill))
          instructionList.Add(New MultilevelBomInstruction("Color", "Unfinished"))
          ' The wood sill is cut like the metal nosings: the unit width plus the standard or
          ' custom horns on each flagged side.
          seg_Length = overall_UnitWidth
          If cpq_ExtendedHorns <> "No" And cpq_ExtendedHorns <> "" And (bAddLeftMulledWindowSill Or bAddRightMulledWindowSill) Then
            instructionList.Add(New MultilevelBomInstruction("Extended Horns", cpq_ExtendedHorns))
            If cpq_ExtendedHorns <> "Custom" And bAddLeftMulledWindowSill Then
              seg_Length += 6
            End If
            If cpq_ExtendedHorns <> "Custom" And bAddRightMulledWindowSill Then
              seg_Length += 6
            End If
            If cpq_CustomExtWidth <> "" Then
              instructionList.Add(New MultilevelBomInstruction("Custom Extended Horns Size", cpq_CustomExtWidth))
              instructionList.Add(New MultilevelBomInstruction("Extended Horns", cpq_ExtendedHorns & " " & cpq_CustomExtWidth))
              If bAddLeftMulledWindowSill Then
                seg_Length += cpq_CustomWidthNum
              End If
              If bAddRightMulledWindowSill Then
                seg_Length += cpq_CustomWidthNum
              End If
            End If
          End If
          instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
          instructionList.Add(New MultilevelBomInstruction("Part For Units", partForUnits))
          CreatePartByLookup(oAssembly, "Wood Part", seg_PartNo, seg_PartNo, seg_Desc, 1, DoorSillColor_Color, seg_Choice, productSequenceCode, instructionList)
        ElseIf cpq_Operation = "Outswing" Then
          ' Outswing wood sills always use 2730, cut the same way as the inswing wood sill.
          seg_Choice = "Wood Sill"
          seg_PartNo = "2730"

          seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, cpq_WeatherstripBumperSill, , seg_Orientation)
          instructionList.Add(New MultilevelBomInstruction("1174W - Swing Door Sill Assembly", "20 Wood"))
          instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
          instructionList.Add(New MultilevelBomInstruction("Species", cpq_WeatherstripBumperSill))
          instructionList.Add(New MultilevelBomInstruction("Color", "Unfinished"))
          seg_Length = overall_UnitWidth
          If cpq_ExtendedHorns <> "No" And cpq_ExtendedHorns <> "" And (bAddLeftMulledWindowSill Or bAddRightMulledWindowSill) Then
            instructionList.Add(New MultilevelBomInstruction("Extended Horns", cpq_ExtendedHorns))
            If cpq_ExtendedHorns <> "Custom" And bAddLeftMulledWindowSill Then
              seg_Length += 6
            End If
            If cpq_ExtendedHorns <> "Custom" And bAddRightMulledWindowSill Then
              seg_Length += 6
            End If
            If cpq_CustomExtWidth <> "" Then
              instructionList.Add(New MultilevelBomInstruction("Custom Extended Horns Size", cpq_CustomExtWidth))
              instructionList.Add(New MultilevelBomInstruction("Extended Horns", cpq_ExtendedHorns & " " & cpq_CustomExtWidth))
              If bAddLeftMulledWindowSill Then
                seg_Length += cpq_CustomWidthNum
              End If
              If bAddRightMulledWindowSill Then
                seg_Length += cpq_CustomWidthNum
              End If
            End If
          End If
          instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
          instructionList.Add(New MultilevelBomInstruction("Part For Units", partForUnits))
          CreatePartByLookup(oAssembly, "Wood Part", seg_PartNo, seg_PartNo, seg_Desc, 1, DoorSillColor_Color, seg_Choice, productSequenceCode, instructionList)
        End If
      End If
    End If

    '***Threshold***
    If cpq_Operation = "Outswing" And (cpq_DoorSill.StartsWith("Aluminum") Or cpq_DoorSill = "Oak" Or cpq_DoorSill = "Mahogany" Or cpq_DoorSill = "Custom Species Wood Sill") Then
      ' The threshold block runs after whichever sill branch ran, for outswing aluminum and solid
      ' wood sills. Edge glue sills are not included.
      seg_Choice = "Threshold"
      ' A 2 1/4" frame overrides both the wood and the aluminum threshold number with 2728.
      seg_PartNo = "2773"
      If cpq_DoorSill.StartsWith("Aluminum") Then
        seg_PartNo = "2772"
      End If
      If cpq_FrameThickness = "2 1/4""" Then
        seg_PartNo = "2728"
      End If
      seg_Qty = 1
      ' The outswing threshold is the segment length less 2.125. For example, a CompLength of 72
      ' gives 69.875.
      seg_Length = oSeg.CompLength - 2.125
      'Check component color and dash
      seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, cpq_bc_ColorSpecies, , seg_Orientation)
      instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
      instructionList.Add(New MultilevelBomInstruction("Frame Species", cpq_FrameSpecies))
      instructionList.Add(New MultilevelBomInstruction("Species", cpq_bc_ColorSpecies))
      ' Compared with the shelter plank, more interior finishes (prefinished and painted, too)
      ' order this threshold Unfinished.
      If cpq_FrameInteriorFinishType.Contains("Primed") Or cpq_FrameInteriorFinishType = "K-Kron2" Or cpq_FrameInteriorFinishType.Contains("Prefinish") Or cpq_FrameInteriorFinishType.Contains("Paint") Then
        instructionList.Add(New MultilevelBomInstruction("Color", "Unfinished"))
      Else
        instructionList.Add(New MultilevelBomInstruction("Color", cpq_FrameInteriorFinishType))
      End If
      instructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
      instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
      CreatePartByLookup(oAssembly, "Wood Part", seg_PartNo, seg_PartNo, seg_Desc, seg_Qty, "", seg_Choice, productSequenceCode, instructionList)

      '***Sill Weatherstrip***
      seg_ColorFinishType = cpq_WeatherstripColor
      ' The weatherstrip is needed when some panels have no sill, or for any 2 1/4" frame. A 2
      ' 1/4" frame counts every panel instead of only the panels without a sill.
      If iQty_Panels > intSillQty Or cpq_FrameThickness = "2 1/4""" Then
        seg_Choice = "Sill Weatherstrip"
        seg_PartNo = "B5049"
        seg_Qty = iQty_Panels - intSillQty
        If cpq_FrameThickness = "2 1/4""" Then
          seg_Qty = iQty_Panels
        End If
        ' The count is multiplied by the threshold length divided by 144. That ratio is passed
        ' through GeneralMath with a 0.1 step and the Up direction.
        seg_Qty *= GeneralMath.Round(seg_Length / 144.0F, 0.1F, GeneralMath.RoundDirection.Up)

        'Modify Panel Width
        If isModifyPanelWidth = True Then
          seg_Qty = 1
          seg_Length = oSeg.CompLength
        End If
        seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , seg_ColorFinishType, seg_Orientation)
        instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
        CreatePartByLookup(oAssembly, "Weatherstrip", seg_PartNo, seg_PartNo, seg_Desc, seg_Qty, seg_ColorFinishType, seg_Choice, productSequenceCode, instructionList)

        seg_Choice = "Sill Weatherstrip"
        If cpq_WeatherstripColor = "Black" Then
          ' The second weatherstrip is B5339 for black and B5089 otherwise. Its length is the sash
          ' width plus 0.28125, e.g. 34.28125 for 34, or twice the width plus 1.125 on French
          ' units, e.g. 69.125.
          seg_PartNo = "B5339"
        Else
          seg_PartNo = "B5089"
        End If
        seg_Qty = iQty_Panels - intSillQty
        If cpq_FrameThickness = "2 1/4""" Then
          seg_Qty = iQty_Panels
        End If
        seg_Length = sillWindow_Width + 0.28125
        If cpq_IsFrenchHinged Then
          seg_Length = sillWindow_Width * 2 + 1.125
        End If

        'Modify Panel Width
        If isModifyPanelWidth = True Then
          seg_Qty = 1
          seg_Length = oSeg.CompLength
        End If
        seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, , seg_ColorFinishType, seg_Orientation)
        instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
        CreatePartByLookup(oAssembly, "Weatherstrip", seg_PartNo, seg_PartNo, seg_Desc, seg_Qty, seg_ColorFinishType, seg_Choice, productSequenceCode, instructionList)
      End If

      '***Door Panels Thresholds***
      If intSillQty > 0 Then
        For i As Integer = 0 To CInt(iQty_Panels - 1)
          ' Only panels whose hinging dash is "S" or "SDLT" get a cover. Single panels use the
          ' segment length less 3.125. Two or three panels use that panel's own width less 0.8125.
          ' Higher counts leave the length at 0.
          If aryAllPartDash(i) = "S" Or aryAllPartDash(i) = "SDLT" Then
            seg_Choice = "Threshold Cover"
            seg_PartNo = "2775"
            seg_Length = 0
            If iQty_Panels = 1 Then
              seg_Length = oSeg.CompLength - 3.125
            ElseIf iQty_Panels = 2 Then
              seg_Length = aryAllPartWidth(i) - 0.8125
            ElseIf iQty_Panels = 3 Then
              seg_Length = aryAllPartWidth(i) - 0.8125
            End If
            seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, cpq_WeatherstripBumperSill, , seg_Orientation)
            instructionList.Add(New MultilevelBomInstruction("Frame Species", cpq_FrameSpecies))
            instructionList.Add(New MultilevelBomInstruction("Species", cpq_WeatherstripBumperSill))
            instructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
            instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))
            instructionList.Add(New MultilevelBomInstruction("Color", cpq_FrameInteriorFinishType))
            CreatePartByLookup(oAssembly, "Wood Part", seg_PartNo, seg_PartNo, seg_Desc, 1, cpq_FrameInteriorFinishType, seg_Choice, productSequenceCode, instructionList)
          End If
        Next
      End If

      '***Shoot bolt grommets placed on top of the wood threshold***
      If cpq_Performance <> "Standard Performance" Then
        instructionList.Add(New MultilevelBomInstruction("Profile", "BHDTD"))
        instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        instructionList.Add(New MultilevelBomInstruction("Part Class", "Hardware"))
        CreatePartByLookup(oAssembly, "Hardware", "BHDXM", "5030930", "Shoot Bolt Grommet", 1, "", "Shoot Bolt Grommet", productSequenceCode, instructionList)
      End If

      ' Factory and field mulls both count here, as in the nosing cap check.
      Dim bAddSill As Boolean = True
      If oWindow.LeftMulls.Count > 0 Then
        For Each oMull As WeltaRia.Mull In oWindow.LeftMulls
          If oMull.MullType = WeltaRia.MullTypes.FactoryMull Or oMull.MullType = WeltaRia.MullTypes.FieldMull Then

            For Each oWin As WeltaRia.AWindow In oMull.LeftWindows
              If CommonConstants.SinglesAreEqual(oWin.StartY, oWindow.StartY) Then
                If CSSharedFunctions.CC_IsExteriorDoor(oWin) Then
                  bAddSill = False
                  Exit For
                End If
              End If
            Next
          End If
          If bAddSill = False Then
            Exit For
          End If
        Next
      End If

      If bAddSill = True Then
        Dim interiorNosingWindows As New WeltaRia.WindowList
        ' The interior nosing list holds just this door, so the single-window Parent Assembly case
        ' applies.
        interiorNosingWindows.Add(oWindow)
        seg_Length = overall_FrameWidth
        ' Jambs deeper than 4.5625 shorten the nosing at both ends by the extension jamb thickness
        ' fetched at the start of the method.
        If xtJambDepth > 4.5625 Then
          seg_Length -= frontGlazeWidextOffset * 2
        End If
        instructionList.Add(New MultilevelBomInstruction("Cut Length", seg_Length))

        If interiorNosingWindows.Count = 1 Then
          instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
        Else
          instructionList.Add(New MultilevelBomInstruction("Parent Assembly", "Sill"))
          Dim interiorNosingUnits As String = ""
          For Each searchedAWindows As WeltaRia.AWindow In interiorNosingWindows
            If interiorNosingUnits <> "" Then
              interiorNosingUnits &= ", "
            End If
            interiorNosingUnits &= searchedAWindows.VisualIndicator
          Next
          instructionList.Add(New MultilevelBomInstruction("Part For Units", interiorNosingUnits))
          instructionList.Add(New MultilevelBomInstruction("1174W - Swing Door Sill Assembly", "20 Wood"))
        End If
        seg_Choice = "Interior Sill Nosing"
        seg_PartNo = "2714"
        seg_Desc = CSSharedFunctions.BOM_CreatePartDescription(seg_Choice, cpq_bc_ColorSpecies, , seg_Orientation)
        instructionList.Add(New MultilevelBomInstruction("Frame Species", cpq_FrameSpecies))
        instructionList.Add(New MultilevelBomInstruction("Interior Species", cpq_bc_ColorSpecies))
        instructionList.Add(New MultilevelBomInstruction("Exterior Species", "-"))
        If cpq_FrameInteriorFinishType.Contains("Primed") Or cpq_FrameInteriorFinishType = "K-Kron2" Or cpq_FrameInteriorFinishType.Contains("Prefinish") Or cpq_FrameInteriorFinishType.Contains("Paint") Then
          instructionList.Add(New MultilevelBomInstruction("Color", "Unfinished"))
        Else
          instructionList.Add(New MultilevelBomInstruction("Color", cpq_FrameInteriorFinishType))
        End If
        Dim visual_Indicator As String = ""
        Dim LooseParts As Boolean = False
        Dim countUnits As Integer = 0
        ' Part For Units and the loose-parts flag come from the run found for this door, following
        ' the same StartY 0 rule as the other sill parts.
        For Each sillseg_SearchHorn As WeltaRia.AWindow In sillSegWindows
          If sillseg_SearchHorn.StartY = 0 Then
            If visual_Indicator <> "" Then
              visual_Indicator &= ", "
            End If
            visual_Indicator &= sillseg_SearchHorn.VisualIndicator
            countUnits += 1
          End If
        Next
        If countUnits > 1 Then
          LooseParts = True
        End If
        instructionList.Add(New MultilevelBomInstruction("Part For Units", visual_Indicator))
        If CSSharedFunctions.CC_IsFieldMull(oWindow) Then
          If LooseParts Then
            instructionList.Add(New MultilevelBomInstruction("Loose Sill Parts", "Yes"))
          End If
        End If
        CreatePartByLookup(oAssembly, "Wood Part", seg_PartNo, seg_PartNo, seg_Desc, 1, cpq_FrameInteriorFinishType, seg_Choice, productSequenceCode, instructionList)
      End If
    End If
  End Sub

End Class
