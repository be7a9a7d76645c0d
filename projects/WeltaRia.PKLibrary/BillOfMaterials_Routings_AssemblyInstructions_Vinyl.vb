' Builds the vinyl production paperwork for a cart by attaching report, schedule, work-center and
' production-line instructions to the multi-level bill of materials. A first pass walks every
' window. It derives per-window flags and answers and picks a work center and production line. It
' then walks each top-level BOM entry and its sub-assemblies, sending each part to cut, saw, bead,
' rebar, hardware or schedule reports by its description and instructions. Radius and geometric
' flags found in that pass are kept for the whole cart and steer a second pass over the cart-level
' BOM: mull components, casings, bow/bay accessories and the parent assembly. Cart-wide reports
' and the product-sequence summary are added last, so they see everything the two passes attached.
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions : Inherits WeltaRia.VSAPKLibrary

#Region "Add Report Instructions - Vinyl"
    ''' <summary>
    ''' Common must hold at least one window, because window 0 supplies the sub-mull group before
    ''' the loop, the series and wrapping answers in the cart pass, and the shipping-label check at
    ''' the end. Nothing is returned. Every result is an instruction appended in place to a BOM node
    ''' or part reached through Common.
    ''' </summary>
    Public Sub AddReportInstructions_Vinyl(ByVal Common As ParadigmPlus.VSACommon)
        Dim IsExternalVendorUnit As Boolean
        Dim IsSlidingDoor As Boolean
        Dim IsDoubleHungStudio As Boolean
        Dim IsSingleHungStudio As Boolean
        Dim IsSingleHungTransom As Boolean
        Dim IsDoubleHungTransom As Boolean
        Dim IsSlidingDoorTransom As Boolean
        Dim IsDoubleSlider As Boolean
        Dim IsTripleSlider As Boolean
        Dim IsSingleHung As Boolean
        Dim IsPictureSlider As Boolean
        Dim IsStudioOfDHSHBay As Boolean
        Dim IsBasement As Boolean
        Dim IsTeutonicOrForgent As Boolean
        Dim PaintBeforeGlass As Boolean
        Dim GlassBeadPartsOnly As Boolean
        ' Recomputed for each window from the unit. Later it is overwritten with a loose line when
        ' a screen-only or glass-only order reaches its screen or glass sub-assembly, and parts
        ' routed after that point in the same window are listed with the new line.
        Dim ProductionLine As String = ""
        Dim OversizedGlass As Boolean
        Dim IsFieldSplit As Boolean
        Dim SashSplit As String
        Dim Finish As CSSharedFunctions.MilenixSpeciesFinishColorInfo
        Dim InteriorStainDesc As String
        Dim IsFilmedSash As Boolean
        Dim ProductSequence As String
        Dim IsOversized As Boolean
        Dim IsDoubleHung As Boolean
        Dim IsFSCSlidingDoor As Boolean
        Dim ScreenOrGlassReplacement As String
        Dim UnitType As String
        Dim ProductTreeName As String
        Dim ReplacementItem As String
        Dim ExteriorCoating As String
        Dim GlazingBeadType As String
        Dim WindowProductName As String
        Dim Hinging As String
        Dim Unit_Model As String
        Dim RadiusWindow As Boolean
        Dim GeometricWindow As Boolean

        ' Taken once from window 0. The field-mull check inside the window loop, the mull
        ' assembly, the unit scan in the casing pass and the parent mull summary all use this one
        ' group, whichever window is being processed.
        Dim SMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(Common.Windows(0))
        ' These two flags only ever turn on and accumulate over the window loop. The cart-level
        ' pass after the loop therefore knows whether any window in the cart was radius or
        ' geometric, while RadiusWindow and GeometricWindow drive routing for the current window
        ' only.
        Dim HasRadiusWindow As Boolean = False
        Dim HasGeometricWindow As Boolean = False

        ' ... run the software that will be needed to create the manifest reports:

        For Index As Integer = 0 To Common.Windows.Count - 1 'all windows      
            ' Every per-window answer and flag is read fresh at the top of each iteration. Nothing
            ' carries over from the previous window except the two cart-wide flags.
            ProductTreeName = CustomString("ReturnProductTreeName", Nothing, Common.Windows(Index))
            WindowProductName = CustomString("ReturnWindowProductName", Nothing, Common.Windows(Index))
            RadiusWindow = CC_IsRadiusHead(Common.Windows(Index))
            GeometricWindow = CC_IsGeometric(Common.Windows(Index))
            UnitType = GetQuestionCurrentBackEndValue(Common.Windows(Index), "Unit", "Unit Type")
            Unit_Model = GetQuestionCurrentBackEndValue(Common.Windows(Index), "Unit", "Model")
            ReplacementItem = GetQuestionCurrentBackEndValue(Common.Windows(Index), "Unit", "Replacement Item")
            Hinging = GetQuestionCurrentBackEndValue(Common.Windows(Index), "Unit", "Hinging")
            GlazingBeadType = GetQuestionCurrentBackEndValue(Common.Windows(Index), "Glass", "Glazing Bead")
            ExteriorCoating = GetQuestionCurrentBackEndValue(Common.Windows(Index), "Species-Finish-Color", "Exterior Coating", True)

            IsExternalVendorUnit = CC_IsExternalVendorUnit(Common.Windows(Index))
            IsSlidingDoor = CC_IsSlidingDoor(Common.Windows(Index))
            IsDoubleHungStudio = CC_IsDoubleHungStudio(Common.Windows(Index))
            IsSingleHungStudio = CC_IsSingleHungStudio(Common.Windows(Index))
            IsDoubleHungTransom = CC_IsDoubleHungTransom(Common.Windows(Index))
            IsSingleHungTransom = CC_IsSingleHungTransom(Common.Windows(Index))
            IsSlidingDoorTransom = CC_IsSlidingDoorTransom(Common.Windows(Index))
            IsDoubleSlider = CC_IsDoubleSlider(Common.Windows(Index))
            IsTripleSlider = CC_IsTripleSlider(Common.Windows(Index))
            IsSingleHung = CC_IsSingleHung(Common.Windows(Index))
            IsPictureSlider = CC_IsPictureSlider(Common.Windows(Index))
            IsStudioOfDHSHBay = CC_IsStudioOfDHSHBay(Common.Windows(Index))
            IsBasement = CC_IsBasement(Common.Windows(Index))
            OversizedGlass = CheckIfOversizedVinylUnit(Common.Windows(Index))
            IsDoubleHung = CC_IsDoubleHung(Common.Windows(Index))
            IsFSCSlidingDoor = CC_IsFSCSlidingDoor(Common.Windows(Index))
            ScreenOrGlassReplacement = GetQuestionCurrentBackEndValue(Common.Windows(Index), "Hardware-Accessories", "Screen", True)

            'CR33038 - adds reports for glass or screen replacement items. Also added screen (both standard and custom) and adds glass dimensions for repair work items.
            If UnitType = "Complete Unit" And ReplacementItem.Length > 0 Then
                ' A complete unit whose replacement item is "Glass Only" or "Screen Only" is
                ' treated as that item for the rest of this window; any other replacement item
                ' leaves UnitType as read. Example: Unit Type "Complete Unit" with Replacement
                ' Item "Screen Only" becomes "Screen Only", which later selects the loose screen
                ' work center and production line.
                Select Case ReplacementItem
                    Case "Glass Only", "Screen Only"
                        UnitType = ReplacementItem
                End Select
            End If

            ' Runs after the replacement check, so a stand-alone glass component ends as "Glass
            ' Only" whatever the replacement item said.
            If CC_IsStandAloneComponentPartsGlass(Common.Windows(Index)) Then
                UnitType = "Glass Only"
            End If

            'Assume we don't have either until we determine otherwise
            IsOversized = False
            ' Both flags are per window. IsOversized is only set while the entry named "Unit" is
            ' processed, so sub-assemblies of top-level entries handled before that entry still
            ' see False.
            GlassBeadPartsOnly = False

            'Purpose: the following code catches that this unit or any units in the cart are radius units, so when we are processing subsequent units, we will make sure to place radius-specific instructions.
            'If this is the first radius or geometric window in the cart, the entire cart will need the Jobs and Schedules report, and Products and Accessories report specifically.
            ' - CR28141
            'If the unit is a radius or geometric head unit and if at least one window in the cart is a radius head unit, geometric head unit or no window in the cart is a radius unit then add instruction of the radius schedule report, Products and Accessories report and Jobs and Schedules Report to the product label. 
            If RadiusWindow = True Then
                HasRadiusWindow = True
            End If
            If GeometricWindow = True Then
                HasGeometricWindow = True
            End If

            ' - CR 22997 Add the sealed glass unit to Liteframe White Series
            ' - CR 28010 Add the sealed glass unit to External Vendor product
            If IsExternalVendorUnit = True Or IsSlidingDoor = True Or IsDoubleHungStudio = True Or IsSingleHungStudio = True Or IsDoubleHungTransom = True Or IsSingleHungTransom = True _
            Or IsStudioOfDHSHBay = True Or IsDoubleSlider = True Or IsTripleSlider = True _
            Or IsPictureSlider = True Or IsBasement = True Or IsSlidingDoorTransom = True Or GlazingBeadType = "Included" Or Common.Windows(Index).SeriesName = "Windquest Series" Then
                ' Any of these unit kinds, beads included with the glazing, or the series named
                ' here force glass beads onto the custom bead list. The hung and single-slider
                ' products of that series are excluded again when the beads are routed, so for
                ' them this flag has no effect on beads.
                GlassBeadPartsOnly = True
            End If
            'CR27519
            PaintBeforeGlass = True

            ' Only a window with at least one BOM entry gets the paint-before-glass instruction on
            ' its first entry, and only then can an exterior coating of "Yes" force custom bead
            ' routing. An empty BOM leaves GlassBeadPartsOnly as decided above.
            If Common.Windows(Index).MultiLevelBOM.Count > 0 Then
                AddPaintBeforeGlassInstruction(Common.Windows(Index), Common.Windows(Index).MultiLevelBOM(0))

                If ExteriorCoating = "Yes" Then
                    GlassBeadPartsOnly = True
                End If
            End If

            'find out if there is an "Uneven Sash Split" in the cart so far
            IsFieldSplit = False

            ' Any sash split answer other than "Even" marks a field split, which later keeps sash
            ' glazing beads off the standard bead list. A window without dimensions, or without
            ' that dimension, is not a field split.
            If Common.Windows(Index).Dimensions IsNot Nothing Then
                If Common.Windows(Index).Dimensions("Sash Split") IsNot Nothing Then
                    SashSplit = Common.Windows(Index).Dimensions("Sash Split").CurrentAnswer.ToString
                    If SashSplit <> "Even" Then IsFieldSplit = True
                End If
            End If

            ' The interior sash finish is read once per window. A "Film" finish marks the sash as
            ' filmed, which, like a field split, keeps sash glazing-bead items off the standard
            ' bead list.
            Finish = CSSharedFunctions.GetSpeciesFinishColorDescription(Common.Windows(Index), "Sash", "Interior", True)
            IsFilmedSash = False
            InteriorStainDesc = Finish.DW_Finish

            If InteriorStainDesc = "Film" Then IsFilmedSash = True

            'CR27291 - remove single hung unit as well.
            ProductionLine = GetProductionLine_Units_Vinyl(Common.Windows(Index))
            ' Cleared for each window and filled from the Unit entry's "Product Sequence"
            ' instruction. A factory or integral mull later copies it onto frame sub-assemblies
            ' that lack one, so a frame under an entry processed before Unit receives an empty
            ' sequence.
            ProductSequence = ""

            'check for frames and mull sashes
            For i As Integer = 0 To Common.Windows(Index).MultiLevelBOM.Count - 1

                Dim InstnVal As String
                ' A fresh work-center instruction for each top-level entry. It is attached to the
                ' Unit entry only when it ends with a non-empty value, but the alternate-series
                ' frame branch also copies its value onto the frame.
                Dim WorkCtrInstruction As New MultilevelBomInstruction("Work Center")

                ' Work-center choice, oversize detection and label instructions apply only to the
                ' entry named "Unit". Every entry, Unit included, then goes on to the field-mull
                ' check and the sub-assembly walk.
                If Common.Windows(Index).MultiLevelBOM(i).Name = "Unit" Then

                    If Common.Windows(Index).MultiLevelBOM(i).Instructions("Product Sequence") IsNot Nothing Then
                        ProductSequence = Common.Windows(Index).MultiLevelBOM(i).Instructions("Product Sequence").Value
                    End If

                    'begin adding the instructions here: assume the window is on one or more standard lines until you find out otherwise.
                    If Not RadiusWindow And Not GeometricWindow OrElse IsExternalVendorUnit = True Then

                        ' Production lines not listed leave the work center as constructed, and
                        ' unless a later override sets it, nothing is attached. The casement
                        ' sub-assembly and welding schedules are skipped for external vendor units
                        ' and for screen-only or glass-only orders.
                        Select Case ProductionLine
                            Case "Casement Line"
                                'assign the work center to run on the casement line as a default.
                                WorkCtrInstruction.Value = "Casement"
                                If Not IsExternalVendorUnit And UnitType <> "Screen Only" And UnitType <> "Glass Only" Then
                                    Add_1039M_CasementSubAssemblyScheduleInstruction(Common.Windows(Index), Common.Windows(Index).MultiLevelBOM(i))
                                    Add_1036M_CasementWeldingScheduleInstruction(Common.Windows(Index), Common.Windows(Index).MultiLevelBOM(i))
                                End If
                            Case "Specials"
                                'CR35778 - why wasn't Radius or Geometric check set only for Specials?!?
                                If RadiusWindow = True Then
                                    ' Within specials, radius outranks geometric, which outranks
                                    ' oversized glass. Because of the outer condition, radius or
                                    ' geometric can be true here only for external vendor units.
                                    WorkCtrInstruction.Value = "Manawa Specials - Radius"
                                ElseIf GeometricWindow = True Then
                                    WorkCtrInstruction.Value = "Manawa Specials - Geometric"
                                ElseIf OversizedGlass = True Then
                                    WorkCtrInstruction.Value = "Manawa Specials - Oversized"
                                Else
                                    WorkCtrInstruction.Value = "Manawa Specials"
                                End If
                            Case "Hung Line"
                                WorkCtrInstruction.Value = "Double Hung"

                            Case "Patio Line"
                                'Case to assign the work centers for vinyl patio door units

                                WorkCtrInstruction.Value = "Patio Door"
                                Add_1054M_PatioAssemblyScheduleInstruction(Common.Windows(Index), Common.Windows(Index).MultiLevelBOM(i))

                            Case "Teutonic Series"
                                'Teutonic Windows should run on "Teutonic" or "Teutonic Doors"
                                WorkCtrInstruction.Value = "Manawa Teutonic Assembly"

                                ' The assignment just above is always replaced by the product-name
                                ' test below: names containing "Door" get the door assembly center
                                ' and all others the plain assembly center. The assembly schedule
                                ' is added either way.
                                Add_1128M_AssemblySchedule(Common.Windows(Index), Common.Windows(Index).MultiLevelBOM(i))

                                If Not WindowProductName.Contains("Door") Then
                                    WorkCtrInstruction.Value = "Manawa Teutonic Assembly"
                                Else
                                    WorkCtrInstruction.Value = "Manawa Teutonic Door Assembly"
                                End If
                        End Select
                        'CR31685
                    ElseIf RadiusWindow = True AndAlso Not Common.Windows(Index).SeriesName = "Teutonic Series" Then
                        'CR 38770 - Double Hung and Single Hung ProductType windows do not get added to radius and geometric report at the frame level and at the sash level
                        If (IsSingleHung = True OrElse IsDoubleHung = True) AndAlso Not IsExternalVendorUnit = True Then 'CR 36996
                            ' Single or double hung radius units that are not external vendor
                            ' units stay on the hung work center; every other radius unit goes to
                            ' radius specials. A radius unit of the excluded series skips this
                            ' branch, reaches the geometric test, and keeps the constructed value
                            ' if it is not geometric.
                            WorkCtrInstruction.Value = "Double Hung"
                        Else
                            WorkCtrInstruction.Value = "Manawa Specials - Radius"
                        End If
                    ElseIf GeometricWindow = True Then
                        WorkCtrInstruction.Value = "Manawa Specials - Geometric"
                    End If
                    ' For radius or geometric units, only the Unit entry's parts with one of the
                    ' two listed IDs go to a schedule, radius taking precedence. The
                    ' purchased-unit instruction is added whenever the unit is radius or
                    ' geometric, even if no such part exists.
                    If GeometricWindow = True OrElse RadiusWindow = True Then
                        'CR35780 Remove the step to send something to Fentech
                        For Each Part As MultilevelBomPart In Common.Windows(Index).MultiLevelBOM(i).Parts
                            If Part.ID = "WindowUnit-Fentech" Or Part.ID = "NoGlassWindowUnit-Fentech" Then
                                If RadiusWindow = True Then
                                    Add_1055M_RadiusScheduleInstruction(Common.Windows(Index), Common.Windows(Index).MultiLevelBOM(i), Part)
                                ElseIf GeometricWindow = True Then
                                    Add_1064M_GeometricScheduleInstruction(Common.Windows(Index), Common.Windows(Index).MultiLevelBOM(i), Part)
                                End If
                            End If
                        Next

                        AddNewAssemblyInstruction(Common.Windows(Index).MultiLevelBOM(i), "Purchased Unit", "Purchased from FenTech")

                    End If

                    'adds labels and ignores casement line assignment for PVC Accessories missing from page 15 of 145 such as Vinyl Swing Bars or Vinyl Stops as they are made on the Casement Line as CRC parts. (Case 32345/Case34775)
                    'CR 37377 This overrides adding the windquest series for geometric and radius at the frame level. 
                    If RadiusWindow = False And GeometricWindow = False AndAlso Common.Windows(Index).SeriesName.ToString = "Windquest Series" And (ProductTreeName.Contains("Transom") Or ProductTreeName.Contains("Studio")) Then
                        ' Runs after the line choice and overrides it: non-radius, non-geometric
                        ' transom or studio units of the named series move to the casement work
                        ' center. Mixing And with AndAlso here still requires every condition to
                        ' hold.
                        WorkCtrInstruction.Value = "Casement"
                    End If

                    'CR26567 Payup request for no cut production for variations of glass and screens 
                    If UnitType = "Glass Only" Then
                        ' Applied last among the work-center assignments, so a loose glass or
                        ' loose screen order replaces every center chosen above, including the
                        ' radius and geometric ones.
                        WorkCtrInstruction.Value = "Manawa Loose"
                    ElseIf UnitType = "Screen Only" Then
                        WorkCtrInstruction.Value = "Bradedor Loose"
                    End If

                    'CR 25081 -  Add work center instruction for Reprocessing parts. 
                    If WorkCtrInstruction.Value <> "" Then
                        ' An empty value means no branch chose a center, and then no work-center
                        ' instruction is attached to the Unit entry.
                        Common.Windows(Index).MultiLevelBOM(i).Instructions.Add(WorkCtrInstruction)
                    End If

                    'find if window or lite is shipped OD
                    If Common.Windows(Index).MultiLevelBOM(i).Instructions("Call Width") IsNot Nothing AndAlso Common.Windows(Index).MultiLevelBOM(i).Instructions("Call Width").Value = "Custom" Then IsOversized = True
                    If Common.Windows(Index).MultiLevelBOM(i).Instructions("Call Height") IsNot Nothing Then _
                       If IsOversized = False Then If Common.Windows(Index).MultiLevelBOM(i).Instructions("Call Height").Value = "Custom" Then IsOversized = True

                    'CR30298 mulled casement with narrow mulls ship as loose mull kit
                    If Not Common.Windows(Index).MultiLevelBOM(i).Instructions("Mull Connection Type") Is Nothing AndAlso Common.Windows(Index).MultiLevelBOM(i).Instructions("Mull Connection Type").Value = "Narrow (Mull Post)" Then IsOversized = True

                    ' The K label is withheld from the two series in this test. The M label below
                    ' is added for every Unit entry whatever the series.
                    IsTeutonicOrForgent = (Common.Windows(Index).SeriesName = "Teutonic Series") Or (Common.Windows(Index).SeriesName = "Forgent Series")
                    'CR35697 - excluding NFRC label for Vinyl Teutonic or Forgent Series. (CR41530 - excluding NFRC label for Vinyl Teutonic or Forgent Windows and Vinyl Doors)
                    'See Add Radius/Geometric Schedule Instruction for the same condition.
                    If Not IsTeutonicOrForgent Then Add_1002K_NFRCLabels(Common.Windows(Index), Common.Windows(Index).MultiLevelBOM(i))

                    Add_1002M_NFRCLabels(Common.Windows(Index), Common.Windows(Index).MultiLevelBOM(i))

                End If

                'find if call back window has mull and if yes, check if there is a fieldmull in the smg
                Dim FieldMull As Boolean = False
                ' The scan uses the group from window 0 and runs for every top-level entry of
                ' every window. With a field mull present, the field-mull schedule is therefore
                ' requested once per entry, each time with the wrapping production line.
                For Each Mull As Mull In SMG.Mulls
                    If Mull.MullType.ToString = "FieldMull" Then FieldMull = True
                Next

                'CR27144 Add field mull instruction 
                If FieldMull Then Add_1086M_FieldMullSchedule(Common, SMG, Common.Windows(Index), Common.Windows(Index).MultiLevelBOM(i), GetProductionLine_Wrapping_Vinyl(Common))


                'main loop for frame and mull sashes
                For Each SubAssy As MultilevelBom In Common.Windows(Index).MultiLevelBOM(i)

                    ' Only grille-bar sub-assemblies set this value. For other names it stays as
                    ' constructed and is attached only if non-empty.
                    Dim SubAssyInstruction As New MultilevelBomInstruction("Work Center")

                    'CR27512 - Modular Transom Series windows do not run on Fentech.  So why does Fentech Glazing Beads appear on the Glazing Bead report?

                    If Not Common.Windows(Index).SeriesName = "Teutonic Series" And Not Common.Windows(Index).SeriesName = "Forgent Series" Then

                        ' Name tests are ordered, so a sub-assembly whose name contains both
                        ' "Frame" and "Sash" is handled as a frame. Each frame part then goes to
                        ' the first matching report in this chain: bead, rebar, saw/welder code
                        ' with profile data, expander, hung part type, then any cut length.
                        If SubAssy.Name.Contains("Frame") Then
                            For Each subassypart As MultilevelBomPart In SubAssy.Parts
                                'CR32146 - added Part Bead descriptions to Fix Bug 19179
                                If subassypart.Description.Contains("Bead") Then

                                    'CR25377
                                    If (IsOversized Or GlassBeadPartsOnly) And Not (Common.Windows(Index).SeriesName = "Windquest Series" And (ProductTreeName = "Double Hung" Or ProductTreeName = "Single Hung" Or ProductTreeName = "Single Slider")) Then
                                        'CR 24636 - screen bead should only appear when  there is glass in the window or if the window comes with a grille package
                                        Add_1032M_CustomGlazingBeadPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)

                                        'CR28861
                                        'WQ Hung -- do not add beads on assembly
                                    ElseIf Not (Common.Windows(Index).SeriesName = "Windquest Series" And (ProductTreeName = "Double Hung" Or ProductTreeName = "Single Hung" Or ProductTreeName = "Single Slider")) Then

                                        ' Reached when the window is neither oversized nor
                                        ' glass-bead-only. The named series' double hung, single
                                        ' hung and single slider products are excluded in both
                                        ' tests, so they always fall to the Else and their own
                                        ' bead list, even when oversized.
                                        Add_1033M_StandardGlazingBeadPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)
                                    Else
                                        Add_1065M_WindquestHungGlazingBeadPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)
                                        'CR 35447 WQ Hung -- do not add beads to labels.
                                    End If

                                ElseIf subassypart.Description.Contains("Re-Bar") Or subassypart.Description.Contains("Rebar") Then
                                    Add_1027M_RebarPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)

                                ElseIf subassypart.Instructions("Saw/Welder Code") IsNot Nothing And subassypart.Instructions("Profile Description") IsNot Nothing And subassypart.Instructions("Profile") IsNot Nothing Then
                                    ' The code letter picks the saw line: C gives casement saw and
                                    ' frame fabbing lists, O the patio saw list, and A hung frame
                                    ' fabbing plus the hung frame saw list. The saw list is
                                    ' skipped for radius or geometric double hung units of the
                                    ' named series. Any other letter adds nothing and ends the
                                    ' chain for that part.
                                    Select Case subassypart.Instructions("Saw/Welder Code").Value
                                        Case "C"
                                            Add_1034M_CasementSawPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)
                                            Add_1030M_CasementFrameFabbingPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)
                                        Case "O"
                                            Add_1035M_PatioSawPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)
                                            'reverted CR37773 patio line for Vinyl PDL.
                                        Case "A"
                                            Add_1041M_HungFrameFabbingPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)

                                            'CR33902 WQ Hung -- do not add SawParts list and HungSawParts list to labels.
                                            If Not (Common.Windows(Index).SeriesName = "Windquest Series" And (IsDoubleHung And (RadiusWindow Or GeometricWindow))) Then
                                                Add_1029M_HungFrameSawPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)
                                            End If
                                    End Select
                                ElseIf subassypart.Instructions("Cut Length") IsNot Nothing And
                                    (subassypart.Description.Contains("Frame Expander") Or subassypart.Description.Contains("Head Expander")) Then
                                    'CR26864
                                    If ProductionLine.Contains("Hung") And Common.Mulls.Count = 0 Then
                                        ' Expanders use the hung frame sub-assembly list only on a
                                        ' hung line when the cart has no mulls. Any mull in the
                                        ' cart sends them to the general cut parts list with the
                                        ' current production line.
                                        Add_1040M_HungFrameSubAssemblyCutPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)
                                    Else
                                        Add_1026M_CutPartsListInstruction(Common.Windows(Index), SubAssy, subassypart, ProductionLine) 'casement frame and sash parts, including mull sashes
                                    End If
                                    'CR21682
                                ElseIf subassypart.Instructions("Part Type") IsNot Nothing AndAlso subassypart.Instructions("Cut Length") IsNot Nothing AndAlso (ProductionLine.Contains("Hung") Or (ProductionLine = "Specials" AndAlso ProductTreeName = "Single Hung")) Then
                                    ' - CR29142 Add a report for the Double Hung Frame Sub Assembly
                                    ' - CR 35778
                                    Add_1040M_HungFrameSubAssemblyCutPartsListInstruction(Common.Windows(Index), SubAssy, subassypart) 'hung frame and sash parts, no mull sashes
                                ElseIf subassypart.Instructions("Cut Length") IsNot Nothing Then
                                    ' Fallback for any remaining cut-length part. Hung-line parts
                                    ' with a part type were already caught by the previous branch,
                                    ' as were single hung units on specials.
                                    Add_1026M_CutPartsListInstruction(Common.Windows(Index), SubAssy, subassypart, ProductionLine) 'casement frame and sash parts, including mull sashes
                                End If

                                ' Separate from the chain above, so a non-bead cut-length frame
                                ' part can land both on a parts list and on the radius or
                                ' geometric schedule. Radius wins when both flags are set.
                                If Not subassypart.Instructions("Cut Length") Is Nothing Then
                                    If Not subassypart.Description.Contains("Bead") Then
                                        If RadiusWindow = True Then
                                            Add_1055M_RadiusScheduleInstruction(Common.Windows(Index), SubAssy, subassypart)
                                        ElseIf GeometricWindow = True Then
                                            Add_1064M_GeometricScheduleInstruction(Common.Windows(Index), SubAssy, subassypart)
                                        End If
                                    End If
                                End If

                                'the CR20970 needs the Instructions("Height") and Instruction("Profile") of the part in the multilevelBomPart Instructions fields to sort the cut parts by profile height
                            Next

                            'CR26585 - keeping the check for double hung series in case the series vinyl changes its coke number used by the smg.
                            If ProductionLine = "Hung Line" Then
                                ' Hung-line frames also get the sub-assembly and welding schedules
                                ' once all their parts have been routed.
                                Add_1038M_HungFrameSubAssemblyScheduleInstruction(Common.Windows(Index), SubAssy)
                                Add_1037M_HungFrameWeldingScheduleInstruction(Common.Windows(Index), SubAssy)
                            End If

                            ' Move labels are added for every frame. Casement frame hardware is
                            ' added only when the hinging answer is non-empty and not "S".
                            Add_1018M_MoveLabelsInstruction(Common.Windows(Index), SubAssy)

                            'CR20972 Screws were moved from the Casement Sash/Panel Welding and Subassembly to the printable Casement Sash Hardware Schedule
                            'CR27512 add Casement Haredware to Forgent
                            If ProductionLine = "Casement Line" And Hinging <> "" And Hinging <> "S" Then
                                Add_1043M_CasementFrameHardwareScheduleInstruction(Common.Windows(Index), SubAssy)
                                'CR Vinyl PDL
                            End If
                            If ProductionLine = "Patio Line" Then
                                Add_1063M_PatioWeldingScheduleInstruction(Common.Windows(Index), SubAssy)
                            End If

                            'find if window has mull and if yes, check if a Factory Mull is assigned to the SMG
                            Dim FactoryMull As Boolean = False
                            ' The loop stops at the first factory mull anywhere in the cart, not
                            ' only in this window. The frame then receives the window's product
                            ' sequence if it has none yet, followed by the mulling schedule.
                            For Each Mull As Mull In Common.Mulls
                                If Mull.MullType.ToString = "FactoryMull" Then
                                    FactoryMull = True
                                    Exit For
                                End If
                            Next
                            If FactoryMull = True Then
                                If SubAssy.Instructions("Product Sequence") Is Nothing Then AddNewAssemblyInstruction(SubAssy, "Product Sequence", ProductSequence)
                                Add_1028M_MullingScheduleInstruction(Common, SubAssy, ProductionLine)
                            End If

                        ElseIf SubAssy.Name.Contains("Sash") Then

                            ' Sash parts follow a similar first-match chain. For a glass-only
                            ' order every bead goes to the cut parts list ahead of the custom and
                            ' standard bead routing used for full units.
                            For Each subassypart As MultilevelBomPart In SubAssy.Parts
                                'CR32146 - added Part Bead descriptions to Fix Bug 19179
                                If subassypart.Description.Contains("Bead") Then
                                    'has sash  and if no, need check if there is fin or bubble in lite for glass views.
                                    If UnitType = "Glass Only" Then
                                        Add_1026M_CutPartsListInstruction(Common.Windows(Index), SubAssy, subassypart, ProductionLine)
                                        'CR 26097 - removed the extra s in sashs for description check

                                        'CR28286
                                    ElseIf (IsOversized Or GlassBeadPartsOnly) And Not (Common.Windows(Index).SeriesName = "Windquest Series" And (ProductTreeName = "Double Hung" Or ProductTreeName = "Single Hung" Or ProductTreeName = "Single Slider")) Then
                                        'CR 24636 - screen bead should only appear when  there is glass in the window or if the window comes with a grille package
                                        Add_1032M_CustomGlazingBeadPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)

                                        'CR28861
                                    ElseIf Not (Common.Windows(Index).SeriesName = "Windquest Series" And (ProductTreeName = "Double Hung" Or ProductTreeName = "Single Hung" Or ProductTreeName = "Single Slider")) Then
                                        'WQ Hung -- add beads to label regardless of OversizedGlass
                                        Add_1033M_StandardGlazingBeadPartsListInstruction(Common.Windows(Index), SubAssy, subassypart) 'screen bead should only appear when  there is glass in the window or if the window comes with a grille package
                                    Else
                                        'WQ Hung -- do not add receptor to label.
                                        Add_1065M_WindquestHungGlazingBeadPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)
                                    End If

                                ElseIf subassypart.Description.Contains("Re-Bar") Or subassypart.Description.Contains("Rebar") Then
                                    Add_1027M_RebarPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)
                                ElseIf subassypart.Instructions("Saw/Welder Code") IsNot Nothing And subassypart.Instructions("Profile Description") IsNot Nothing And subassypart.Instructions("Profile") IsNot Nothing Then
                                    ' C and O behave as for frames; B adds the hung sash part-type
                                    ' sort, fabbing and saw lists. Code A, which frames use, adds
                                    ' nothing for sashes.
                                    Select Case subassypart.Instructions("Saw/Welder Code").Value
                                        Case "C"
                                            Add_1034M_CasementSawPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)
                                            'CR Vinyl PDL
                                        Case "O"
                                            Add_1035M_PatioSawPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)
                                            'reverted CR37773 patio line for Vinyl PDL.
                                        Case "B"
                                            AddHungSashSawPartTypeSortInstruction(Common.Windows(Index), SubAssy, subassypart)
                                            Add_1051M_HungSashFabbingPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)
                                            Add_1045M_HungSashSawPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)
                                    End Select
                                ElseIf subassypart.Instructions("Part Type") IsNot Nothing AndAlso subassypart.Instructions("Part Type").Value = "Rail Filler" Then
                                    ' Rail fillers are matched by exact part type and take
                                    ' precedence over the plain cut-length fallback.
                                    Add_1073M_WoodRailFillerPartsList(Common.Windows(Index), SubAssy, subassypart)
                                ElseIf subassypart.Instructions("Cut Length") IsNot Nothing Then
                                    Add_1026M_CutPartsListInstruction(Common.Windows(Index), SubAssy, subassypart, ProductionLine)
                                End If

                                'CR33902 add screen bead OversizedGlass for Single Hung product type
                                If Not Common.Windows(Index).SeriesName = "Windquest Series" And WindowProductName = "Single Hung" And Not Common.Windows(Index).Shape = WindowTypes.Arch Then
                                    If subassypart.Instructions("Cut Length") IsNot Nothing Then
                                        If Not subassypart.Description.Contains("Bead") Then
                                            If RadiusWindow = True Then
                                                Add_1055M_RadiusScheduleInstruction(Common.Windows(Index), SubAssy, subassypart)
                                            ElseIf GeometricWindow = True Then
                                                Add_1064M_GeometricScheduleInstruction(Common.Windows(Index), SubAssy, subassypart)
                                                'CR30406 add the if statement to exclude 'AddRadiusScheduleInstruction' when window selected is 'Arch'
                                            End If
                                        End If
                                    End If
                                End If

                            Next

                            ' The schedules depend on the production line, which a loose screen or
                            ' glass sub-assembly earlier in this window may already have changed.
                            ' Casement sashes get hardware only for hinging L, R or V; hung sashes
                            ' get hardware and welding; patio sashes get welding.
                            Add_1018M_MoveLabelsInstruction(Common.Windows(Index), SubAssy)
                            If ProductionLine = "Casement Line" Then
                                'CR 14702
                                If (Hinging = "L" Or Hinging = "R" Or Hinging = "V") Then Add_1044M_CasementSashHardwareScheduleInstruction(Common.Windows(Index), SubAssy)
                            ElseIf ProductionLine = "Hung Line" Then
                                Add_1053M_HungSashHardwareScheduleInstruction(Common.Windows(Index), SubAssy)
                                Add_1052M_HungSashWeldingScheduleInstruction(Common.Windows(Index), SubAssy)
                            ElseIf ProductionLine = "Patio Line" Then
                                Add_1063M_PatioWeldingScheduleInstruction(Common.Windows(Index), SubAssy)
                                'CR Vinyl PDL
                            End If
                            'changes for Vinyl casing changes
                        ElseIf SubAssy.Name.Contains("Screen") Then

                            'CR21176 - added addition of screens to the Teutonic Series - if it passes the test
                            Dim IsConjunctiveTestServer As Boolean = CC_IsUserOnDevServer(Common.Windows(Index))

                            ' The screen parts list is produced only for the two series and
                            ' product pairs named here, or when CC_IsUserOnDevServer returned True
                            ' for this window.
                            If (Common.Windows(Index).SeriesName = "Latitude Series" And WindowProductName = "Exterior Swinging Door") OrElse
                                (Common.Windows(Index).SeriesName = "Windquest Series" And WindowProductName = "DoubleSlidingDoor") OrElse
                                    IsConjunctiveTestServer = True Then

                                Add_1005M_ScreenPartsListInstruction(Common.Windows(Index), SubAssy)
                            End If

                            ' For screen-only orders the line switches to loose screen. The
                            ' variable is shared by every later sub-assembly of the same window,
                            ' so their lists receive the new line until the next window recomputes
                            ' it.
                            If UnitType = "Screen Only" Then
                                ProductionLine = "Loose Screen"
                            End If

                        ElseIf SubAssy.Name.Contains("Grille Bars") Then
                            ' Grille bars get a fixed work center through SubAssyInstruction,
                            ' which is attached just below.
                            SubAssyInstruction.Value = "Vinyl Specials - PDL"

                        ElseIf SubAssy.Name.Contains("Glass") Then

                            'CR 20740 - add Glass Ship Loose Only Production sequence code and Glass Work Center for loose glass only orders and override production line
                            If UnitType = "Glass Only" Then
                                ' The same switch for glass-only orders: sub-assemblies processed
                                ' later in this window are routed with the loose glass line.
                                ProductionLine = "Loose Glass"
                            End If

                        End If

                        ' Attaches the grille-bar work center. Other names leave the value as
                        ' constructed, and nothing is added for them.
                        If SubAssyInstruction.Value <> "" Then
                            SubAssy.Instructions.Add(SubAssyInstruction)
                        End If

                        'CR26312 -  when the cart is ordered as low or high performance glass, the paint before glass instruction should be added for each frame
                        If (SubAssy.Name.Contains("Frame") Or SubAssy.Name.Contains("Sash")) And ExteriorCoating = "Yes" Then
                            ' With an exterior coating of "Yes", every frame and sash sub-assembly
                            ' gets its own paint-before-glass instruction, on top of the one put
                            ' on the window's first BOM entry.
                            AddPaintBeforeGlassInstruction(Common.Windows(Index), SubAssy)
                        End If

                    ElseIf Common.Windows(Index).SeriesName = "Teutonic Series" Or Common.Windows(Index).SeriesName = "Forgent Series" Then

                        ' Looked up at the top of the alternate-series branch, so the sash and
                        ' screen branches below use this same value for the current sub-assembly.
                        Dim IsConjunctiveTestServer As Boolean = CC_IsUserOnDevServer(Common.Windows(Index))

                        'CR21176 - Modular Transom windows  do not run on Fentech
                        If SubAssy.Name = "Frame" Then

                            ' Only a sub-assembly named exactly "Frame" is handled here, unlike
                            ' the Contains test of the other branch. It first gets the cart name
                            ' and the work-center value chosen for this top-level entry, which
                            ' only the Unit branch fills.
                            AddCartNameInstruction_Teutonic_Forgent(Common.Windows(Index), SubAssy)
                            AddNewAssemblyInstruction(SubAssy, "Work Center", WorkCtrInstruction.Value)

                            'CR24367 Forgent Sliding door
                            If IsSlidingDoor Then AddNewAssemblyInstruction(SubAssy, "1158M - Sliding Door Weep Schedule", SubAssy.Name)

                            For Each subassypart As MultilevelBomPart In SubAssy.Parts
                                ' The part type is read for each part. Parts whose type is "Frame"
                                ' are kept off the general cut lists below.
                                InstnVal = GetInstructionValues(subassypart.Instructions("Part Type"))
                                If subassypart.Description.Contains("Bead") And UnitType <> "Component Part Kit" Then
                                    ' Beads get the glazing bead and fabbing lists except in
                                    ' component part kits. Kit beads fail this test and fall
                                    ' through to the remaining tests.
                                    Add_1149M_GlazingBeadPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)
                                    Add_1286M_CutPartsFabbingPartsList(Common.Windows(Index), SubAssy, subassypart, ProductionLine)

                                    'alphabetized rebar, weldment.
                                    'Manawa - Brute - Re-Bar
                                    'CR 42008 - add Sill to list of vinyl sills for rebar
                                ElseIf subassypart.Description.Contains("Re-Bar") Or subassypart.Description.Contains("Rebar") Or
                                        subassypart.Description.Contains("Reinforcement") Or
                                        subassypart.Description.Contains("Aluminum Sill") Or subassypart.Description.Contains("ADA Sill") Then
                                    Add_1147M_SteelSawPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)
                                ElseIf subassypart.Description.Contains("Screen") Then
                                    Add_1148M_ScreenFramePartsListInstruction(Common.Windows(Index), SubAssy, subassypart)

                                ElseIf subassypart.Instructions("Saw/Welder Code") IsNot Nothing And subassypart.Instructions("Profile Description") IsNot Nothing And subassypart.Instructions("Profile") IsNot Nothing Then
                                    'CR26889


                                    Dim DoorSillInstr As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
                                    ' The door sill answer comes from window 0's wrapping, so it
                                    ' is the same for every window. Unless it is the thermally
                                    ' broken aluminum sill, sliding doors of the series tested in
                                    ' the inner If get the sliding door saw and CNC lists and
                                    ' everything else the standard saw list. With that sill, every
                                    ' saw-coded part goes to the specials saw list.
                                    If DoorSillInstr <> "Thermally Broken Aluminum Sill" Then
                                        'CR41528 Forgent Hinged Doors
                                        'CR42592 Forgent Sliding Doors
                                        If Common.Windows(Index).SeriesName = "Teutonic Series" AndAlso IsSlidingDoor <> False Then
                                            Add_1307M_SlidingDoorSawPartsList(Common.Windows(Index), SubAssy, subassypart)
                                            Add_1309M_Teutonic_ForgentSlidingDoorCNCSchedule(Common.Windows(Index), SubAssy, subassypart)
                                        Else
                                            Add_1122M_SawPartsList(Common.Windows(Index), SubAssy, subassypart)
                                        End If
                                    Else
                                        Add_1127M_SpecialsSawPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)
                                    End If
                                ElseIf subassypart.Instructions("Cut Length") IsNot Nothing And Not InstnVal = "Frame" And UnitType <> "Component Part Kit" Then
                                    Add_1150M_CutPartsList(Common.Windows(Index), SubAssy, subassypart, ProductionLine)
                                    Add_1286M_CutPartsFabbingPartsList(Common.Windows(Index), SubAssy, subassypart, ProductionLine) 'CR Vinyl PDL
                                End If
                                ' Weep slot and radius or geometric scheduling apply to non-bead
                                ' cut-length parts, except for the series excluded in this test.
                                If Not subassypart.Instructions("Cut Length") Is Nothing Then
                                    'CR34148 Forgent field split
                                    If Not subassypart.Description.Contains("Bead") And Not Common.Windows(Index).SeriesName = "Forgent Series" Then
                                        Add_1118M_FrameWeepSlotSchedule(Common.Windows(Index), SubAssy, subassypart)

                                        If RadiusWindow = True Then
                                            Add_1055M_RadiusScheduleInstruction(Common.Windows(Index), SubAssy, subassypart)
                                        ElseIf GeometricWindow = True Then
                                            Add_1064M_GeometricScheduleInstruction(Common.Windows(Index), SubAssy, subassypart)
                                        End If
                                    End If
                                End If
                                ' Independent of the chain above: frame-type parts of the series
                                ' named here always get the standard saw list, possibly in
                                ' addition to one chosen above.
                                If Common.Windows(Index).SeriesName = "Forgent Series" And InstnVal = "Frame" Then
                                    Add_1122M_SawPartsList(Common.Windows(Index), SubAssy, subassypart)
                                End If
                            Next

                            ' Hung, slider and sliding-window products are matched by substring of
                            ' the product tree name. "Sliding Window" needs its own test because
                            ' it does not contain "Slider".
                            If ProductTreeName.Contains("Double Hung") Or ProductTreeName.Contains("Slider") Or ProductTreeName.Contains("Sliding Window") Then
                                Add_1292M_HungFrameSubAssemblySchedule(Common.Windows(Index), SubAssy)
                            End If
                            'CR28005
                            'adds label to sliding windows entered as 'Sliding Window' since 'DoubleSlider' is coming back as 'Sliding Window' from base code.
                            If Common.Windows(Index).SeriesName = "Forgent Series" Then
                                ' For the series named, the fabbing schedules follow the product
                                ' family. Products that are neither hung or sliding nor casement
                                ' or awning get none.
                                If ProductTreeName.Contains("Double Hung") Or ProductTreeName.Contains("Slider") Or ProductTreeName.Contains("Sliding Window") Then
                                    Add_1291M_HungFrameFabbingSchedule(Common.Windows(Index), SubAssy)
                                ElseIf ProductTreeName.Contains("Casement") Or ProductTreeName.Contains("Awnings") Then
                                    Add_1295M_CasementSubAssemblySchedule(Common.Windows(Index), SubAssy)
                                    Add_1276M_CasementFrameFabbingSchedule(Common.Windows(Index), SubAssy)
                                End If
                            End If
                            ' Children of the frame are matched by exact name. The hardware
                            ' schedules are attached to the frame itself, not to the hardware
                            ' child.
                            For Each Assy As MultilevelBom In SubAssy
                                If Assy.Name = "Frame Hardware" Then
                                    'CR33431 windows do not run on Casement Hardware line 
                                    'CR32564
                                    'CR Vinyl PDL
                                    ' - CR29141 Add a report for the Casements Frame Hardware Schedule 
                                    If Common.Windows(Index).SeriesName = "Teutonic Series" Then
                                        Add_1124M_TeutonicFrameHardwareSchedule(Common.Windows(Index), SubAssy)
                                    ElseIf Common.Windows(Index).SeriesName = "Forgent Series" Then
                                        If ProductTreeName.Contains("Casement") Or ProductTreeName.Contains("Awnings") Then
                                            Add_1278M_CasementFrameHardwareSchedule(Common.Windows(Index), SubAssy)
                                        End If
                                    End If

                                ElseIf Assy.Name = "Frame Cut Parts" Then
                                    ' Frame cut parts sit two levels down. A screen receiver of a
                                    ' triple sliding window of the series tested goes to the half
                                    ' screen list, reported against the frame. Other cut-length
                                    ' parts that are not frame-type go to the cut and fabbing
                                    ' lists against their own sub-assembly.
                                    For Each subsubassy As MultilevelBom In Assy
                                        For Each subassypart As MultilevelBomPart In subsubassy.Parts
                                            InstnVal = GetInstructionValues(subassypart.Instructions("Part Type"))
                                            'CR 42631
                                            If CC_IsForgentTripleSlidingWindow(Common.Windows(Index)) And subassypart.Description.Contains("Screen Receiver") Then
                                                Add_1374M_HalfScreen_CutPartsList(Common.Windows(Index), SubAssy, subassypart, ProductionLine)
                                            ElseIf subassypart.Instructions("Cut Length") IsNot Nothing And Not InstnVal = "Frame" Then
                                                Add_1150M_CutPartsList(Common.Windows(Index), subsubassy, subassypart, ProductionLine)
                                                Add_1286M_CutPartsFabbingPartsList(Common.Windows(Index), subsubassy, subassypart, ProductionLine) 'CR Vinyl PDL
                                            End If
                                        Next
                                    Next
                                ElseIf Assy.Name = "Screen Receiver" Then
                                    ' Screen receivers get the half screen list either for that
                                    ' triple slider or when the screen answer is "Half Screen".
                                    ' They are reported against the receiver assembly, with its
                                    ' name passed as the line.
                                    For Each subassypart As MultilevelBomPart In Assy.Parts
                                        InstnVal = GetInstructionValues(subassypart.Instructions("Part Type"))
                                        'CR 42449 & CR 42631 - Include Half Screen Report for Forgent Triple Sliding windows.
                                        If (CC_IsForgentTripleSlidingWindow(Common.Windows(Index)) Or ScreenOrGlassReplacement = "Half Screen") And subassypart.Description.Contains("Screen Receiver") Then
                                            Add_1374M_HalfScreen_CutPartsList(Common.Windows(Index), Assy, subassypart, Assy.Name)
                                        End If
                                    Next
                                ElseIf Common.Windows(Index).SeriesName = "Forgent Series" And Assy.Name.Contains("Mull Post") Then
                                    'CR41528 Forgent Hinged Doors
                                    For Each subassypart As MultilevelBomPart In Assy.Parts
                                        InstnVal = GetInstructionValues(subassypart.Instructions("Part Type"))
                                        If InstnVal.Contains("Mull Post Cladding") Then
                                            Add_1281M_CutAccessoriesPartsListInstruction(Common, Assy, subassypart)
                                        End If
                                    Next
                                End If
                            Next


                            'CR41805
                            Add_1154M_MoveLabelInstruction(Common.Windows(Index), SubAssy)

                            Add_1153M_WeldingSchedule(Common.Windows(Index), SubAssy)

                            'find if window has mull and if yes, check if an Integral Mull is assigned to the SMG
                            Dim IntegralMull As Boolean = False
                            ' The first main mull whose selected option's backend name contains
                            ' "Integral Mull" triggers the product sequence and mulling schedule
                            ' for this frame, as factory mulls do in the other branch. Mulls with
                            ' no selected option are skipped.
                            For Each Mull As Mull In Common.Mulls
                                If Mull.MullType = MullTypes.MainMull Then
                                    If Not Mull.SelectedMullOption Is Nothing Then
                                        If Mull.SelectedMullOption.BackendName.Contains("Integral Mull") Then
                                            IntegralMull = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                            If IntegralMull = True Then
                                If SubAssy.Instructions("Product Sequence") Is Nothing Then AddNewAssemblyInstruction(SubAssy, "Product Sequence", ProductSequence)
                                Add_1028M_MullingScheduleInstruction(Common, SubAssy, ProductionLine)
                            End If

                            ' Horizontal T mull posts get frame weep slot schedules whether the
                            ' part sits directly on the post or one level below it.
                            For Each Assy As MultilevelBom In SubAssy
                                If Assy.Name.Contains("Mull Post") Then
                                    For Each subassypart As MultilevelBomPart In Assy.Parts
                                        If subassypart.Description.Contains("T Mull Post") And subassypart.Description.Contains("Horizontal") Then Add_1118M_FrameWeepSlotSchedule(Common.Windows(Index), Assy, subassypart)
                                    Next
                                    For Each Window As MultilevelBom In Assy
                                        For Each subassypart As MultilevelBomPart In Window.Parts
                                            If subassypart.Description.Contains("T Mull Post") And subassypart.Description.Contains("Horizontal") Then Add_1118M_FrameWeepSlotSchedule(Common.Windows(Index), Assy, subassypart)
                                            'CR 40835
                                            If subassypart.ID.Contains("554091") Or subassypart.ID.Contains("244536") Then 'Remilled scraps
                                                Add_1150M_CutPartsList(Common.Windows(Index), Window, subassypart, ProductionLine)
                                                Add_1286M_CutPartsFabbingPartsList(Common.Windows(Index), Window, subassypart, ProductionLine) 'CR Vinyl PDL
                                                Dim Route As ArrayList = Window.Routing
                                                BOM_AddRouteCodes(Route, "Manawa Cut Parts", 164, 0, 0.0)
                                                AddLeadTimeRoutingInstructionsToAssemblies(Common, Common.Windows(Index), Window, "Manawa Cut Parts")
                                            End If
                                        Next
                                    Next
                                End If
                            Next
                            ' The mull assembly is added for every frame of these series, using
                            ' the group taken from window 0.
                            Add_1188M_MullAssembly(Common.Windows(Index), SMG, SubAssy)

                        ElseIf SubAssy.Name.Contains("Sash") OrElse SubAssy.Name.Contains("Panel") Then
                            ' Sashes and panels share one branch. Beads in glass-only orders go to
                            ' the cut lists, and in other orders, component part kits aside, to
                            ' the glazing bead list; kit beads get nothing here.
                            AddCartNameInstruction_Teutonic_Forgent(Common.Windows(Index), SubAssy)

                            For Each subassypart As MultilevelBomPart In SubAssy.Parts
                                If subassypart.Description.Contains("Bead") Then
                                    'CR 40835 - 41776
                                    If UnitType = "Glass Only" Then
                                        Add_1150M_CutPartsList(Common.Windows(Index), SubAssy, subassypart, ProductionLine)
                                        Add_1286M_CutPartsFabbingPartsList(Common.Windows(Index), SubAssy, subassypart, ProductionLine) 'CR Vinyl PDL
                                    ElseIf Not UnitType = "Component Part Kit" Then  'CR 40885

                                        Add_1149M_GlazingBeadPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)
                                        Add_1286M_CutPartsFabbingPartsList(Common.Windows(Index), SubAssy, subassypart, ProductionLine)

                                    End If

                                    'Manawa - Brute - Re-Bar
                                ElseIf subassypart.Description.Contains("Re-Bar") Or subassypart.Description.Contains("Rebar") Or
                                        subassypart.Description.Contains("Reinforcement") Then
                                    If Not Common.Windows(Index).SeriesName = "Teutonic Series" AndAlso Not Common.Windows(Index).SeriesName = "Forgent Series" Then
                                        If Not IsSlidingDoor Then
                                            Add_1147M_SteelSawPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)
                                        End If
                                    End If
                                    Add_1286M_CutPartsFabbingPartsList(Common.Windows(Index), SubAssy, subassypart, ProductionLine)

                                ElseIf subassypart.Instructions("Saw/Welder Code") IsNot Nothing And subassypart.Instructions("Profile Description") IsNot Nothing And subassypart.Instructions("Profile") IsNot Nothing Then
                                    'CR27117 - add Sash Style instruction for parts with covers or grilles
                                    Dim SashStyle As String = GetQuestionCurrentBackEndValue(Common.Windows(Index), "Unit", "Sash Style", True)

                                    'CR 35366 & CR41782
                                    If IsConjunctiveTestServer Then
                                        ' When the dev-server flag is set, the sash style is
                                        ' ignored and the standard lists are used. Otherwise
                                        ' styles containing "98mm" or "118mm" go to the specials
                                        ' saw list below.
                                        Add_1122M_SawPartsList(Common.Windows(Index), SubAssy, subassypart)
                                        Add_1151M_TeutonicSashFabbingPartsList(Common.Windows(Index), SubAssy, subassypart)
                                    ElseIf Not SashStyle.Contains("98mm") And Not SashStyle.Contains("118mm") Then
                                        Add_1122M_SawPartsList(Common.Windows(Index), SubAssy, subassypart)
                                        Add_1151M_TeutonicSashFabbingPartsList(Common.Windows(Index), SubAssy, subassypart)
                                    Else
                                        Add_1127M_SpecialsSawPartsListInstruction(Common.Windows(Index), SubAssy, subassypart)
                                    End If
                                    'CR28156 FSC sashes running multiple times.
                                ElseIf Common.Windows(Index).SeriesName = "Forgent Series" AndAlso
                                    (subassypart.Description.Contains("Rail") OrElse subassypart.Description.Contains("Checkrail") OrElse
                                    subassypart.Description.Contains("Stile")) Then
                                    'CR Forgent
                                    Add_1122M_SawPartsList(Common.Windows(Index), SubAssy, subassypart)

                                ElseIf subassypart.Instructions("Cut Length") IsNot Nothing AndAlso Not Common.Windows(Index).SeriesName = "Teutonic Series" AndAlso Not Common.Windows(Index).SeriesName = "Forgent Series" AndAlso Not IsSlidingDoor Then
                                    Add_1150M_CutPartsList(Common.Windows(Index), SubAssy, subassypart, ProductionLine)
                                    Add_1286M_CutPartsFabbingPartsList(Common.Windows(Index), SubAssy, subassypart, ProductionLine) 'CR Vinyl PDL
                                End If
                                If (Common.Windows(Index).SeriesName = "Teutonic Series" Or Common.Windows(Index).SeriesName = "Forgent Series") Then
                                    If IsSlidingDoor Then
                                        'CR42063
                                        If Not subassypart.Description.Contains("Rebar") Then
                                            ' Sliding-door sash parts get the CNC schedule and the
                                            ' sliding door saw list in addition to whatever the
                                            ' chain chose, except parts described as "Rebar".
                                            Add_1309M_Teutonic_ForgentSlidingDoorCNCSchedule(Common.Windows(Index), SubAssy, subassypart)
                                            Add_1307M_SlidingDoorSawPartsList(Common.Windows(Index), SubAssy, subassypart)
                                        End If
                                    End If
                                End If
                                ' Radius and geometric scheduling for non-bead cut-length sash
                                ' parts; radius is checked first.
                                If Not subassypart.Instructions("Cut Length") Is Nothing Then
                                    If Not subassypart.Description.Contains("Bead") Then
                                        If RadiusWindow = True Then
                                            Add_1055M_RadiusScheduleInstruction(Common.Windows(Index), SubAssy, subassypart)
                                        ElseIf GeometricWindow = True Then
                                            Add_1064M_GeometricScheduleInstruction(Common.Windows(Index), SubAssy, subassypart)
                                        End If
                                    End If
                                End If
                            Next

                            'CR26244 adds Forgent Sash Fabbing
                            Add_1277M_SashFabbingSchedule(Common.Windows(Index), SubAssy)

                            For Each Assy As MultilevelBom In SubAssy
                                If Assy.Name = "Sash Hardware" Then
                                    ' Sash hardware schedules follow the series. The first series
                                    ' skips door products and attaches the schedule to the sash;
                                    ' the second chooses hung or casement hardware from the
                                    ' product tree name and attaches it to the hardware child.
                                    If Common.Windows(Index).SeriesName = "Teutonic Series" Then
                                        'This work center is excluded from doors
                                        If Not WindowProductName.Contains("Door") Then Add_1126M_TeutonicSashHardwareSchedule(Common.Windows(Index), SubAssy)
                                    ElseIf Common.Windows(Index).SeriesName = "Forgent Series" Then
                                        If ProductTreeName.Contains("Double Hung") Or ProductTreeName.Contains("Sliding") Then
                                            Add_1293M_HungSashHardwareSchedule(Common.Windows(Index), Assy)
                                        Else
                                            Add_1279M_CasementSashHardwareSchedule(Common.Windows(Index), Assy) 'CR25231 'CR 37490 - create Casement Hardware when Product type is Awnings
                                        End If
                                    End If
                                ElseIf Assy.Name = "Sash Cut Parts" Then
                                    ' Sash cut parts are grouped by item name. Rebar items give
                                    ' cut lists for non-frame-type parts. Glazing bead and
                                    ' receptor items use the standard bead list only when the
                                    ' window is not a sash set, a sliding window, oversized, field
                                    ' split or filmed, and bead items also exclude the listed
                                    ' model. Otherwise they fall to the last branch and get cut
                                    ' lists.
                                    For Each Item As MultilevelBom In Assy
                                        If Item.Name.Contains("Rebar") Then
                                            For Each subassypart As MultilevelBomPart In Item.Parts
                                                InstnVal = GetInstructionValues(subassypart.Instructions("Part Type"))
                                                If subassypart.Instructions("Cut Length") IsNot Nothing And Not InstnVal = "Frame" Then
                                                    Add_1150M_CutPartsList(Common.Windows(Index), Item, subassypart, ProductionLine)
                                                    Add_1286M_CutPartsFabbingPartsList(Common.Windows(Index), Item, subassypart, ProductionLine) 'CR Vinyl PDL
                                                End If
                                            Next
                                            'CR 14702
                                            'CR 39414
                                        ElseIf Item.Name = "Glazing Bead" AndAlso Not ProductTreeName.Contains("Sash Set") AndAlso Not IsOversized AndAlso Not Unit_Model.Contains("Glastra/Wood") _
                                            AndAlso Not IsFieldSplit AndAlso Not IsFilmedSash AndAlso Not ProductTreeName = "Sliding Window" Then
                                            For Each subassypart As MultilevelBomPart In Item.Parts
                                                Add_1033M_StandardGlazingBeadPartsListInstruction(Common.Windows(Index), Item, subassypart)
                                            Next
                                        ElseIf Item.Name = "Glazing Bead Receptor" AndAlso Not ProductTreeName.Contains("Sash Set") AndAlso Not IsOversized AndAlso Not IsFieldSplit AndAlso Not IsFilmedSash AndAlso Not ProductTreeName = "Sliding Window" Then
                                            For Each subassypart As MultilevelBomPart In Item.Parts
                                                ' Receptor items contribute only parts whose
                                                ' description also contains "Glazing Bead"; other
                                                ' receptor parts are skipped.
                                                If subassypart.Description.Contains("Glazing Bead") Then ' - CR 19800 avoid glazing bead receptors to produce parts and scheduling tickets
                                                    Add_1033M_StandardGlazingBeadPartsListInstruction(Common.Windows(Index), Item, subassypart)
                                                End If
                                            Next
                                        Else
                                            For Each subassypart As MultilevelBomPart In Item.Parts
                                                InstnVal = GetInstructionValues(subassypart.Instructions("Part Type"))
                                                If subassypart.Instructions("Cut Length") IsNot Nothing And Not InstnVal = "Frame" Then
                                                    Add_1150M_CutPartsList(Common.Windows(Index), Item, subassypart, ProductionLine)
                                                    Add_1286M_CutPartsFabbingPartsList(Common.Windows(Index), Item, subassypart, ProductionLine) 'CR Vinyl PDL

                                                End If
                                            Next
                                        End If
                                    Next

                                End If
                            Next

                            ' The move label and welding schedule follow for every sash or panel
                            ' once all its parts and children are handled.
                            Add_1154M_MoveLabelInstruction(Common.Windows(Index), SubAssy)

                            Add_1153M_WeldingSchedule(Common.Windows(Index), SubAssy)
                            'screens move to frames that need them 
                        ElseIf SubAssy.Name.Contains("Screen") Then

                            ' Uses the dev-server flag looked up at the start of this branch.
                            If (Common.Windows(Index).SeriesName = "Latitude Series" And WindowProductName = "Exterior Swinging Door") OrElse
                                (Common.Windows(Index).SeriesName = "Windquest Series" And WindowProductName = "DoubleSlidingDoor") OrElse
                                    IsConjunctiveTestServer = True Then

                                Add_1005M_ScreenPartsListInstruction(Common.Windows(Index), SubAssy)
                            End If

                            ' As in the other branch, a screen-only order moves the rest of this
                            ' window to the loose screen line.
                            If UnitType = "Screen Only" Then
                                ProductionLine = "Loose Screen"
                            End If

                        ElseIf SubAssy.Name.Contains("Grille Bars") Then
                            SubAssyInstruction.Value = "Vinyl Specials - PDL"

                        ElseIf SubAssy.Name.Contains("Glass") Then
                            If UnitType = "Glass Only" Then
                                ProductionLine = "Loose Glass"
                            End If
                            'add pdl scheduling and fabbing for Teutonic series
                        ElseIf SubAssy.Name.Contains("PDL") Then
                            ' PDL sub-assemblies send only horizontal or vertical bar parts to the
                            ' PDL cut list and the fabbing list, and then receive the cart name.
                            For Each subassypart As MultilevelBomPart In SubAssy.Parts
                                If subassypart.Description.Contains("Bar") And (subassypart.Description.Contains("Horizontal") Or subassypart.Description.Contains("Vertical")) Then
                                    Add_1272M_PDL_CutPartsList(Common.Windows(Index), SubAssy, subassypart, ProductionLine)
                                    Add_1286M_CutPartsFabbingPartsList(Common.Windows(Index), SubAssy, subassypart, ProductionLine) 'CR Vinyl PDL
                                End If
                            Next
                            AddCartNameInstruction_Teutonic_Forgent(Common.Windows(Index), SubAssy)
                        End If

                        If SubAssyInstruction.Value <> "" Then
                            SubAssy.Instructions.Add(SubAssyInstruction)
                        End If

                        ' Runs for every child of every sub-assembly in these series, whichever
                        ' branch handled the parent. A child's direct parts can therefore be
                        ' listed here even when the child was also visited above.
                        For Each SubAssy2 As MultilevelBom In SubAssy
                            'CR31995 - Add Excluded Characters to omit Strapping option for Vinyl Jambs
                            If SubAssy2.Name = "Rebar" Then
                                For Each subassypart As MultilevelBomPart In SubAssy2.Parts
                                    If subassypart.Description.Contains("Re-Bar") Or subassypart.Description.Contains("Rebar") Or
                                        subassypart.Description.Contains("Reinforcement") Or
                                        subassypart.Description.Contains("Aluminum Sill") Or subassypart.Description.Contains("ADA Sill") Then
                                        Add_1147M_SteelSawPartsListInstruction(Common.Windows(Index), SubAssy2, subassypart)
                                    End If
                                Next
                            ElseIf SubAssy2.Name = "Glazing Bead" Then
                                For Each subassypart As MultilevelBomPart In SubAssy2.Parts
                                    ' Glazing bead children go to the cut lists for glass-only
                                    ' orders and component part kits, and to the glazing bead list
                                    ' otherwise.
                                    If UnitType = "Glass Only" Or UnitType = "Component Part Kit" Then
                                        Add_1150M_CutPartsList(Common.Windows(Index), SubAssy2, subassypart, ProductionLine)
                                        Add_1286M_CutPartsFabbingPartsList(Common.Windows(Index), SubAssy2, subassypart, ProductionLine) 'CR Vinyl PDL
                                    Else
                                        Add_1149M_GlazingBeadPartsListInstruction(Common.Windows(Index), SubAssy2, subassypart)
                                    End If
                                Next
                            ElseIf SubAssy2.Name.Contains("PDL") Then
                                For Each subassypart As MultilevelBomPart In SubAssy2.Parts
                                    If subassypart.Description.Contains("Bar") And (subassypart.Description.Contains("Horizontal") Or subassypart.Description.Contains("Vertical")) Then
                                        Add_1272M_PDL_CutPartsList(Common.Windows(Index), SubAssy2, subassypart, ProductionLine)
                                        Add_1286M_CutPartsFabbingPartsList(Common.Windows(Index), SubAssy2, subassypart, ProductionLine) 'CR Vinyl PDL
                                    End If
                                Next
                            Else
                                For Each subassypart As MultilevelBomPart In SubAssy2.Parts
                                    If subassypart.Description.Contains("Re-Bar") Or subassypart.Description.Contains("Rebar") Or
                                       subassypart.Description.Contains("Reinforcement") Or
                                       subassypart.Description.Contains("Aluminum Sill") Or subassypart.Description.Contains("ADA Sill") Then
                                        'CR42008 - vinyl Forgent casement combos have the rebar coming through this routine with a part type of sill, this omits the saw instructions
                                        If Common.Windows(Index).SeriesName = "Forgent Series" AndAlso ProductTreeName.Contains("Casement/Awning Direct Set") Then
                                            Add_1150M_CutPartsList(Common.Windows(Index), SubAssy2, subassypart, ProductionLine)
                                        Else
                                            Add_1147M_SteelSawPartsListInstruction(Common.Windows(Index), SubAssy2, subassypart)

                                        End If
                                    ElseIf subassypart.Description.Contains("Glazing Bead") AndAlso Not ProductTreeName.Contains("Direct Set") AndAlso Not IsOversized AndAlso Not Unit_Model.Contains("Glastra/Wood") AndAlso Not (IsFSCSlidingDoor Or CC_IsFSCSlidingDoorTransom(Common.Windows(Index))) Then
                                        ' Beads reach this branch only when the product is not
                                        ' direct set, not oversized, not the listed model and not
                                        ' the checked sliding door or transom kind. Single sliders
                                        ' of the series named go to the cut lists and all others
                                        ' to the standard bead list. Beads failing those checks
                                        ' fall to the Else.
                                        If Common.Windows(Index).SeriesName = "Forgent Series" Then
                                            If Common.Windows(Index).ProductType.ToString = "SingleSlider" Then
                                                'CR40889- add the glazing bead to label if not Forgent vinyl SingleSlider
                                                Add_1150M_CutPartsList(Common.Windows(Index), SubAssy2, subassypart, ProductionLine)
                                                Add_1286M_CutPartsFabbingPartsList(Common.Windows(Index), SubAssy2, subassypart, ProductionLine) 'CR Vinyl PDL
                                            Else
                                                Add_1033M_StandardGlazingBeadPartsListInstruction(Common.Windows(Index), SubAssy2, subassypart)
                                            End If
                                        Else
                                            Add_1033M_StandardGlazingBeadPartsListInstruction(Common.Windows(Index), SubAssy2, subassypart)
                                        End If

                                    Else
                                        ' Catch-all with no cut-length check: every remaining part
                                        ' of the child is put on the cut and fabbing lists.
                                        Add_1150M_CutPartsList(Common.Windows(Index), SubAssy2, subassypart, ProductionLine)
                                        Add_1286M_CutPartsFabbingPartsList(Common.Windows(Index), SubAssy2, subassypart, ProductionLine) 'CR Vinyl PDL
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next

            Next

        Next

        'CR 30365 - Corrected Welding Routings for Vinyl Bay/Bow Sets, create Product Sequence Code based on Wrapping cut parts. 
        'Starts with the most number of walls, then rolls down to add the least wall thickness to be used.
        For i As Integer = 0 To Common.MultiLevelBOM.Count - 1
            ' Second pass, over the cart-level BOM, after every window has been processed, so the
            ' radius and geometric flags cover the whole cart. Entries with an empty name are
            ' skipped.
            Dim AssyWork As MultilevelBom = Common.MultiLevelBOM(i)
            ' The wrapping production line is read for each entry. It is the line for mull cut
            ' lists and the value of the parent assembly's production line instruction.
            Dim ParentSequence As String = GetProductionLine_Wrapping_Vinyl(Common)
            If AssyWork.Name <> "" Then
                ' Both instructions start empty. Only the cases below that set a value cause them
                ' to be attached.
                Dim Instruction As New MultilevelBomInstruction("Work Center", "")
                Dim Instruction2 As New MultilevelBomInstruction("Production Line", "")
                Dim SubAssyName As String = AssyWork.Name
                ' Any entry whose name contains "Extension Jamb" is handled as "Extension Jambs",
                ' so variants share the casing case.
                If AssyWork.Name.Contains("Extension Jamb") Then SubAssyName = "Extension Jambs"
                Select Case SubAssyName
                    Case "Mull Components"
                        Instruction.Value = "Vinyl Accessories"
                        If AssyWork.Name = "Mull Components" Then
                            ' Checker and AccChecker hold "True"/"False" as strings, and CBool
                            ' turns them back into Booleans below. Checker becomes "False" as soon
                            ' as a non-field-mull cut-length part is seen, even in a radius or
                            ' geometric cart where that part got no list. That alone triggers the
                            ' mulling or patio schedule at the end.
                            Dim Checker As String = True
                            Dim AccChecker As String = False
                            For Each MullAssy As MultilevelBom In AssyWork
                                Dim MullType As String = ""
                                ' A missing mull type or connection instruction reads as an empty
                                ' string, which counts as not a field mull and matches none of the
                                ' connection tests.
                                If MullAssy.Instructions("Mull Type") IsNot Nothing Then MullType = MullAssy.Instructions("Mull Type").Value

                                Dim ConnectType As String = ""
                                If MullAssy.Instructions("Mull Connection Type") IsNot Nothing Then ConnectType = MullAssy.Instructions("Mull Connection Type").Value

                                For Each AssyPart As MultilevelBomPart In MullAssy.Parts
                                    ' Rebar and steel reinforcement go to the rebar list, or to
                                    ' the steel saw list when window 0 is of the series named;
                                    ' wood reinforcement and ladder blocks go to the wood spread
                                    ' mull list. Every series test in this pass uses window 0.
                                    If AssyPart.Description.Contains("Re-Bar") Or AssyPart.Description.Contains("Rebar") Or
                                        AssyPart.Description.Contains("Steel Mull Reinforcement") Then
                                        'Manawa - Brute
                                        If Not Common.Windows(0).SeriesName = "Teutonic Series" Then
                                            Add_1027M_RebarPartsListInstruction(Common.Windows(0), MullAssy, AssyPart)
                                        Else
                                            Add_1147M_SteelSawPartsListInstruction(Common.Windows(0), MullAssy, AssyPart)
                                        End If
                                    ElseIf AssyPart.Description.Contains("Wood Mull Reinforcement") Or AssyPart.Description.Contains("Mull Ladder Blocks") Then
                                        Add_1069M_WoodSpreadMullPartsList(Common.Windows(0), MullAssy, AssyPart)
                                    ElseIf AssyPart.Instructions("Cut Length") IsNot Nothing Then
                                        If Not MullType = "FieldMull" Then
                                            ' Non-field-mull cut parts are listed only when no
                                            ' window in the cart is radius or geometric. Example:
                                            ' in a two-window cart whose second window is radius,
                                            ' these lists are skipped for every mull, because the
                                            ' flag was set during the window pass.
                                            If HasGeometricWindow = False And HasRadiusWindow = False Then
                                                If Not Common.Windows(0).SeriesName = "Teutonic Series" And Not Common.Windows(0).SeriesName = "Forgent Series" Then
                                                    Add_1026M_CutPartsListInstruction(Common.Windows(0), MullAssy, AssyPart, ParentSequence)
                                                ElseIf Common.Windows(0).SeriesName = "Forgent Series" Then
                                                    'CR42102 Forgent mull compnents
                                                    Dim MCInstr As String = GetInstructionValues(AssyPart.Instructions("Part Type"))
                                                    ' Flush, impact or V707 connections send mull
                                                    ' cladding and casing stops to the cut accessories
                                                    ' list. All other parts of the series go to the cut
                                                    ' and fabbing lists with the wrapping line.
                                                    If (ConnectType = "Flush Mull" Or ConnectType.Contains("Impact") Or ConnectType.Contains("V707")) And (MCInstr.Contains("Mull Cladding") Or MCInstr.Contains("Casing Stop")) Then
                                                        Add_1281M_CutAccessoriesPartsListInstruction(Common, MullAssy, AssyPart)
                                                    Else
                                                        Add_1150M_CutPartsList(Common.Windows(0), MullAssy, AssyPart, ParentSequence)
                                                        ' Both the cut parts list and the fabbing list get
                                                        ' the wrapping line in ParentSequence.
                                                        Add_1286M_CutPartsFabbingPartsList(Common.Windows(0), MullAssy, AssyPart, ParentSequence) 'CR Vinyl PDL
                                                    End If
                                                Else
                                                    Add_1150M_CutPartsList(Common.Windows(0), MullAssy, AssyPart, ParentSequence)
                                                    Add_1286M_CutPartsFabbingPartsList(Common.Windows(0), MullAssy, AssyPart, ParentSequence) 'CR Vinyl PDL
                                                End If

                                            End If
                                            Checker = False
                                        ElseIf MullType = "FieldMull" Then
                                            If Common.Windows(0).SeriesName = "Forgent Series" Then
                                                'CR42101 -Forgent Field Mull
                                                Dim FMCInstr As String = GetInstructionValues(AssyPart.Instructions("Part Type"))
                                                ' Field mulls are listed only for the series named
                                                ' and only with those connection types. Cladding and
                                                ' casing stops go to cut accessories; covers,
                                                ' receptors and aluminum reinforcement go to the cut
                                                ' list. Other parts and series are skipped.
                                                If ConnectType = "Flush Mull" Or ConnectType.Contains("Impact") Or ConnectType.Contains("V707") Then
                                                    If FMCInstr.Contains("Mull Cladding") Or FMCInstr.Contains("Casing Stop") Then
                                                        Add_1281M_CutAccessoriesPartsListInstruction(Common, MullAssy, AssyPart)
                                                    ElseIf FMCInstr.Contains("Mull Cover") Or FMCInstr.Contains(" Flush Mull Cover") Or FMCInstr.Contains("Mull Receptor") Or FMCInstr.Contains("Aluminum Reinforcement") Then
                                                        'CR43548 - Medina Unit Mull Reinforcement Extrusion
                                                        Add_1150M_CutPartsList(Common.Windows(0), MullAssy, AssyPart, ParentSequence)
                                                    End If
                                                End If
                                            End If
                                        Else
                                            Add_1026M_CutPartsListInstruction(Common.Windows(0), MullAssy, AssyPart, "Loose Mull Kit Component")
                                            AccChecker = True
                                        End If
                                    End If
                                Next
                            Next
                            ' Parts attached directly to the mull components entry. Rebar is
                            ' handled as above. Drip and mullion caps with a cut length go to the
                            ' cut lists only in carts with no radius or geometric window, using
                            ' the loose mull kit line for the series named.
                            For Each AssyPart As MultilevelBomPart In AssyWork.Parts
                                If AssyPart.Description.Contains("Re-Bar") Or AssyPart.Description.Contains("Rebar") Then
                                    'Manawa - Brute
                                    If Not Common.Windows(0).SeriesName = "Teutonic Series" Then
                                        Add_1027M_RebarPartsListInstruction(Common.Windows(0), AssyWork, AssyPart)
                                    Else
                                        Add_1147M_SteelSawPartsListInstruction(Common.Windows(0), AssyWork, AssyPart)
                                    End If
                                ElseIf AssyPart.Instructions("Cut Length") IsNot Nothing And (AssyPart.Description.Contains("Drip Cap") Or AssyPart.Description.Contains("Mullion Cap")) Then
                                    If Not CBool(AccChecker) Then
                                        If HasGeometricWindow = False And HasRadiusWindow = False Then
                                            If Not Common.Windows(0).SeriesName = "Forgent Series" Then
                                                Add_1026M_CutPartsListInstruction(Common.Windows(0), AssyWork, AssyPart, ParentSequence)
                                            Else
                                                Add_1150M_CutPartsList(Common.Windows(0), AssyWork, AssyPart, "Loose Mull Kit Component")
                                            End If
                                        End If
                                    ElseIf AccChecker Then
                                        If Not Common.Windows(0).SeriesName = "Forgent Series" Then
                                            Add_1026M_CutPartsListInstruction(Common.Windows(0), AssyWork, AssyPart, "Loose Mull Kit Component")
                                        Else
                                            Add_1150M_CutPartsList(Common.Windows(0), AssyWork, AssyPart, "Loose Mull Kit Component")
                                        End If
                                    End If
                                End If
                            Next
                            ' If any non-field-mull cut part was seen, the entry gets the mulling
                            ' schedule, or the patio assembly schedule when the wrapping line is
                            ' the patio line. An entry that holds only field mulls gets neither.
                            If Not CBool(Checker) AndAlso Not ParentSequence = "Patio Line" Then
                                Add_1028M_MullingScheduleInstruction(Common, AssyWork, ParentSequence)
                            ElseIf Not CBool(Checker) AndAlso ParentSequence = "Patio Line" Then
                                'CR 37602
                                Add_1054M_PatioAssemblyScheduleInstruction(Common.Windows(0), AssyWork)
                            End If
                        End If
                    Case "Exterior Casing/Accessories", "Interior Casing/Accessories", "Extension Jambs"
                        ' Casings and extension jambs share the accessories work center and the
                        ' routing below.
                        Instruction.Value = "Vinyl Accessories"

                        ' - CR28567/CR30858 - exclude the exterior casing from the non special windows
                        'CR25717 was designed to separate Jamb Clips from other casing material
                        Dim JambsApplied As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True)
                        ' All casing answers come from window 0's wrapping, so one set of answers
                        ' governs every casing entry.
                        Dim InteriorCasings As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True)
                        Dim ApplyInteriorCasings As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Interior Casing/Accessories", True)
                        Dim ExteriorCasings As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
                        Dim ApplyExteriorCasings As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True)
                        Dim ReplacementPrep As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Replacement Prep", True)
                        Dim InstallationPrep As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Installation Prep", True)
                        Dim ModelName As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Model")
                        Dim ReplacementPart As Boolean = False
                        ' ReplacementPart marks expander prep: a replacement prep containing
                        ' "Expander", or exactly that installation prep. It decides whether
                        ' expander parts ship loose instead of joining the cut accessories list.
                        If ReplacementPrep.Contains("Expander") Or InstallationPrep = "Remove Fin and Drill with Sill Frame Expander" Then ReplacementPart = True

                        ' And binds tighter than Or, so the flag is cleared when the current entry
                        ' is the interior casing with an interior answer of "Frame Expander", or
                        ' the exterior casing with an exterior answer of "Frame Expander".
                        ' Example: expander prep plus an interior casing entry answered "Frame
                        ' Expander" resets the flag to False for that entry.
                        If ReplacementPart = True AndAlso (AssyWork.Name = "Interior Casing/Accessories" And InteriorCasings = "Frame Expander" Or AssyWork.Name = "Exterior Casing/Accessories" And ExteriorCasings = "Frame Expander") Then
                            'CR 40927
                            ReplacementPart = False
                        End If

                        For Each AssyPart As MultilevelBomPart In AssyWork.Parts
                            Dim Desc As String = AssyPart.Description
                            ' Only parts that have both a part type and a cut length, jamb clips
                            ' excluded, are routed. Jamb clips and uncut parts get nothing here.
                            If AssyPart.Instructions("Part Type") IsNot Nothing AndAlso Not AssyPart.Instructions("Cut Length") Is Nothing AndAlso AssyPart.Instructions("Part Type").Value <> "Jamb Clip" Then
                                'CR31269
                                Dim CutSpecialsReport As Boolean = True
                                ' Cut-accessory listing is on by default. For exterior casings in
                                ' a radius or geometric cart, the helper decides part by part.
                                If AssyWork.Name = "Exterior Casing/Accessories" AndAlso (HasGeometricWindow = True Or HasRadiusWindow = True) Then
                                    CutSpecialsReport = CheckIfAccessoryPartCutInAccessoriesDepartment(Common, AssyWork, AssyPart, HasGeometricWindow, HasRadiusWindow)
                                End If

                                'CR 26134 this change will break the program in the transformation of the new code to the future release.
                                'Sub 2 need to remain to pass the 1 qualification and run on the accessories 

                                'CR21697 - adds Sill Gasket to fabbing PL
                                If AssyPart.Instructions("Cut Length") IsNot Nothing AndAlso Not (AssyPart.Description.Contains("Expander") And ReplacementPart = True) Then
                                    ' A cut part goes to a cut accessories list, the
                                    ' series-specific one for the two series named. The exception
                                    ' is an expander part while ReplacementPart is set, which goes
                                    ' instead to a cut list with the "Ship Loose" line.
                                    If CutSpecialsReport = True Then
                                        'CR41956
                                        If Common.Windows(0).SeriesName = "Forgent Series" OrElse Common.Windows(0).SeriesName = "Teutonic Series" Then
                                            Add_1281M_CutAccessoriesPartsListInstruction(Common, AssyWork, AssyPart) '- CR 27159 
                                        Else
                                            Add_1058M_CutAccessoriesPartsListInstruction(Common, AssyWork, AssyPart) '- CR 27159 
                                        End If
                                    End If
                                ElseIf AssyPart.Instructions("Cut Length") IsNot Nothing AndAlso AssyPart.Description.Contains("Expander") Then
                                    If Common.Windows(0).SeriesName = "Forgent Series" Then
                                        'CR44052
                                        Add_1150M_CutPartsList(Common.Windows(0), AssyWork, AssyPart, "Ship Loose")
                                    Else
                                        Add_1026M_CutPartsListInstruction(Common.Windows(0), AssyWork, AssyPart, "Ship Loose")
                                    End If
                                End If

                                '- End of change

                                ' - CR24626 - Add Specials PDL 19952 - adds for the Bay and Bow clips (the Mull Components and Extension Parts go through the previous condition)

                                'CR31269
                                Dim CutSpecials As Boolean = False

                                ' Specials scheduling is off by default. Only exterior casings in
                                ' radius or geometric carts can turn it on, through the helper.
                                If AssyWork.Name = "Exterior Casing/Accessories" AndAlso (HasGeometricWindow = True Or HasRadiusWindow = True) Then
                                    CutSpecials = CheckIfAccessoryPartCutInSpecials(Common, AssyWork, AssyPart, HasGeometricWindow, HasRadiusWindow)
                                End If

                                'CR23057 Fen-Tech Curved parts labels	
                                Dim FentechUnitFound As Boolean = False
                                ' Scans the window list of the group from window 0. Any matching
                                ' unit turns off specials scheduling for frame expander parts and
                                ' enables the head-part instruction below.
                                For Each win As AWindow In SMG.WIDs
                                    If CC_IsFenTechUnit(win) Then
                                        FentechUnitFound = True

                                    End If
                                Next
                                'CR23057
                                If FentechUnitFound = True AndAlso AssyPart.Description.Contains("Frame Expander") Then
                                    '40602: edited the if statement to exclude the Composition Specials Report in case of Expander on a Fentech Unit.
                                    CutSpecials = False
                                End If
                                '39695 & 40236: removed Specials Pl from all non-radial windows 
                                If HasRadiusWindow = True AndAlso CutSpecials = True Then
                                    ' Radius takes precedence when the cart has both radius and
                                    ' geometric windows.
                                    Add_1055M_RadiusScheduleInstruction(Common.Windows(0), AssyWork, AssyPart)
                                ElseIf HasGeometricWindow = True AndAlso CutSpecials = True Then
                                    Add_1064M_GeometricScheduleInstruction(Common.Windows(0), AssyWork, AssyPart)
                                End If
                                'must cut fentech jamb parts and Head frame expander CR23434
                                Dim SizingStandard As String = GetInstructionValues(AssyPart.Instructions("Profile"))
                                ' Shape defaults to "-" when the casing entry has no shape name.
                                ' The value is stored on a part instruction for head parts whose
                                ' profile is one of the listed codes, and only when a matching
                                ' unit was found.
                                Dim Shape As String = "-"
                                If AssyWork.Instructions("Shape Name") IsNot Nothing Then Shape = AssyWork.Instructions("Shape Name").Value
                                If FentechUnitFound = True AndAlso AssyPart.Description.Contains("Head") And (SizingStandard = "MW023" Or SizingStandard = "MW024" Or
                                SizingStandard = "MW028" Or SizingStandard = "MW037" Or
                                SizingStandard = "MW039" Or SizingStandard = "MW042") Then
                                    AddNewPartInstruction(AssyPart, "1342K - Fen-Tech Parts List", Shape)
                                End If
                            End If
                        Next

                    Case "Bow/Bay Accessories"
                        ' Bow/bay accessories get a fixed work center and the bow/bay schedule.
                        Instruction.Value = "Vinyl Specials - Bow & Bay"
                        Add_1056M_BowBayScheduleInstruction(Common, AssyWork)
                        'main work area of main assemblies in cart
                    Case "Parent Window Assembly Instructions"
                        ' The parent assembly gets the wrapping production line when it is
                        ' non-empty, then the mull summary and mulling category built from window
                        ' 0's group. The manifest instruction is added only when
                        ' CC_IsUserOnDevServer returns True for window 0.
                        If ParentSequence <> "" Then Instruction2.Value = ParentSequence
                        AddMullSummaryInstruction_Vinyl(Common, SMG, AssyWork)
                        AddMullingCategoryInstruction_Vinyl(Common, SMG, AssyWork)

                        '32757 - add back only to JAVA EA 
                        If CC_IsUserOnDevServer(Common.Windows(0)) Then AddNewAssemblyInstruction(AssyWork, "1046K - Shipping Manifest", "-")
                End Select
                ' An instruction is added only when a case gave it a value and the entry has no
                ' instruction of that name yet, so existing instructions are neither duplicated
                ' nor replaced.
                If Not Instruction.Value = "" And AssyWork.Instructions(Instruction.Name) Is Nothing Then AssyWork.Instructions.Add(Instruction)
                If Not Instruction2.Value = "" And AssyWork.Instructions(Instruction2.Name) Is Nothing Then AssyWork.Instructions.Add(Instruction2)
            End If
        Next

        ' ... run the "miscellaneous" reports:        
        'CR 31615
        ChangeGlassScreenProductSequenceCodes(Common)

        ' The cart-wide reports run after both passes. The glass and screen product-sequence codes
        ' have already been changed just above.
        AddSpecialsCategoryAssemblyInstructions(Common)

        'CR45541
        Add_1067M_PaintLabelInstruction(Common)

        'CR25752 shipping label for Teutonic
        If Common.Windows(0).SeriesName = "Teutonic Series" Then Add_1016M_ShippingLabel(Common)

        Dim IsSlidingDoorORListedModelType As Boolean = False
        For Each window As AWindow In Common.Windows
            If CC_IsSlidingDoor(window) Then
                IsSlidingDoorORListedModelType = True
                Exit For
            End If
        Next
        'CR 29717
        Add_1025M_ShipmentSchedule(Common)
        'CR42005 Vinyl Quality Assurance Schedule
        Add_1070M_QualityAssuranceSchedule(Common)

        ' Runs last, after every product sequence above has been set or changed.
        AddAllProductSequencesInstruction(Common)
    End Sub
#End Region

End Class
