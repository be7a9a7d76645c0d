' Builds the wood extension jamb, trim adapter and frame filler parts for one sub-mull group, then
' delivers each part or assembly to the common or unit frame that owns it. The method has two
' modes, chosen by whether the given common holds the group's first unit. The owning common
' computes everything for the whole group. Every other common only attaches what the owner parked
' for it in property bags. In build mode, group-wide answers and flags are read first, each side
' is split into Window, Group and Perimeter entries, and each entry's outline segments become
' parts through shared settings and instruction objects. The owning common must therefore be
' processed before the other commons of the group, or nothing will be waiting for them.
Imports WeltaRia
Imports TormeVex

Partial Public Class BillOfMaterials_Wrapping
    Inherits WeltaRia.VSAPKLibrary

#Region "Wood - Extension Jambs and Adapter"

    ''' <summary>
    ''' Builds extension jamb, trim adapter and frame filler parts for the whole sub-mull group
    ''' of this common's first window. For the group's other commons it only attaches the parts
    ''' parked for them. Requires common.Windows to hold at least one window.
    ''' </summary>
    Private Sub WoodAddExtensionJambParts(ByVal common As AVSACommon)
        ' WIDs lists the group's units in group order. WIDs(0) decides which common does the
        ' build. Every later lookup by ID or VisualIndicator searches only this list, so a unit
        ' outside the group can never become a move target or a radius routing unit.
        Dim SMG As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(common.Windows(0))
        ' Only the common that owns the group's first window builds parts, and it builds them
        ' for the whole group at once. Every other common in the group only collects what that
        ' build parked for it in property bags. Building in this branch too would duplicate
        ' parts.
        If SMG.WIDs(0) IsNot common.Windows(0) Then
            'move the parts that were kept for the windows of this common
            For Each tempWindow As AWindow In common.Windows
                ' A unit without a property bag cannot have anything parked for it, so nothing is
                ' attached and no key is removed for that unit. Its common still gets its parked
                ' assemblies through the check after this loop.
                If tempWindow.PropertyBag IsNot Nothing Then
                    ' Keys carry the window ID, and the value is the part list stored by the
                    ' build branch.
                    If tempWindow.PropertyBag.ContainsKey("WoodAddExtensionJambParts_MoveToFrame::" & tempWindow.ID.ToString) Then
                        ' The frame BOM is reached in two steps, first the unit's "Unit" BOM and
                        ' then its "Frame" child. A Nothing at either step leaves oFrameBom
                        ' Nothing, and the parked list is then not attached anywhere.
                        Dim oUnitBom As MultilevelBom = tempWindow.MultiLevelBOM("Unit")
                        Dim oFrameBom As MultilevelBom = Nothing
                        If oUnitBom IsNot Nothing Then
                            oFrameBom = oUnitBom("Frame")
                        End If
                        If oFrameBom IsNot Nothing Then
                            ' AddRange appends the parked parts after whatever the frame BOM
                            ' already holds. They keep the order in which the build branch parked
                            ' them, which is the order of the assemblies and then of the filler
                            ' BOMs.
                            oFrameBom.Parts.AddRange(tempWindow.PropertyBag("WoodAddExtensionJambParts_MoveToFrame::" & tempWindow.ID.ToString))
                        End If
                        ' The key is removed whether or not a frame BOM was found, so each
                        ' parked list is attached at most once.
                        tempWindow.PropertyBag.Remove("WoodAddExtensionJambParts_MoveToFrame::" & tempWindow.ID.ToString)
                    End If
                End If
            Next
            ' The common's own key is checked only after every unit has been handled. Frame parts
            ' for its units are therefore attached even when no assembly was parked for the common
            ' itself.
            If common.PropertyBag IsNot Nothing Then
                If common.PropertyBag.ContainsKey("WoodAddExtensionJambParts_MoveToCommon::" & common.ID.ToString) Then
                    ' The parked value is a BOM holding whole assemblies, which are added as
                    ' they are.
                    common.MultiLevelBOM.AddRange(common.PropertyBag("WoodAddExtensionJambParts_MoveToCommon::" & common.ID.ToString))
                    ' Removing the key stops a second call for this common from adding the same
                    ' assemblies to its BOM again.
                    common.PropertyBag.Remove("WoodAddExtensionJambParts_MoveToCommon::" & common.ID.ToString)
                    ' Nothing follows in this branch, so returning here and falling through to the
                    ' end of the method give the same result. Neither path builds any parts.
                    Return
                End If
            End If
        Else
            ' One settings object and one instruction list are shared by every part made
            ' below. Each part's instructions are added just before its create call.
            Dim oGSettings As New CompSettings
            Dim oCSettings As New CompSettings
            ' The method never clears this list between parts. Every adapter, jamb, barb and
            ' filler create call below receives this same list object, with the instructions added
            ' just before that call.
            Dim oMInstList As New MultilevelBomInstructionList
            ' Holds only entries that produced at least one part. The frame moves, the
            ' loose-assembly count, numbering and hand-off to commons all run on this list after
            ' every side is done, so the count sees the assemblies of all sides together.
            Dim oClsInfoAssWPartsList As New List(Of clsMilenixWoodXJBInfoAssembyWithParts)
            ' Filled from two places: the settings call made for each segment's first unit, and
            ' the casement frame-size pass that runs after the assemblies are placed. Each record
            ' pairs a unit with one of its segment indexes and a filler type, and parts are
            ' created from these records last.
            Dim oClsInfoFillerList As New List(Of clsMilenixWoodXJBInfoFillers)

            ' Every answer is read once from the first unit's wrapping, so all sides and units
            ' of the group use the same answers.
            Dim strJInt_Jambs As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                         "Casing-Jambs-Trim", _
                                                                         "Door Sill", True)
            ' Also read by the frame-thickness test in the unit loop. There, Contains on the
            ' thickness text lets a floor-sill unit count as a 2 1/8" or 2 1/4" frame even when
            ' its own frame thickness answer differs.
            Dim strJInt_Sill As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                        "Casing-Jambs-Trim", _
                                                                        "Floor Sill on Bottommost Window(s)", True)
            ' This is the only answer here requested with False as the last argument. Its parsed
            ' value is the base depth that part widths are measured from, and it is the threshold
            ' most perimeter tests compare the jamb depth against.
            Dim strJInt_BaseAngle As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                             "Casing-Jambs-Trim", _
                                                                             "Jamb Base", False)
            ' Parsed with Frac2Num as the default exterior depth of every side. The perimeter
            ' decision also compares this first depth against the base, even on sides 1 and 2,
            ' which take their exterior depth from other answers.
            Dim strJInt_Depth As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                         "Casing-Jambs-Trim", _
                                                                         "Jamb Depth", True)
            ' Used only on side index 1, and only when the answer is not empty. Otherwise side 1
            ' keeps the first depth.
            Dim strJInt_Depth2 As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                          "Casing-Jambs-Trim", _
                                                                          "Jamb Depth 2", True)
            ' Used only on side index 2, and only when the answer is not empty. Otherwise side 2
            ' keeps the first depth.
            Dim strJInt_Depth3 As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                          "Casing-Jambs-Trim", _
                                                                          "Jamb Depth 3", True)
            ' Read only for entries that hold a multi-slider. Its parsed value then becomes the
            ' part width directly, and the depth difference is ignored for that entry.
            Dim strJInt_Buildup As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                           "Casing-Jambs-Trim", _
                                                                           "Jamb Build-up", True)
            ' Compared only against "Yes". That value forces a perimeter part on every side.
            ' Together with bContains12EX_21EX_32EX it also switches inner entries to the fixed
            ' snapping depths.
            Dim strJInt_FlushInteriorLook As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                                     "Casing-Jambs-Trim", _
                                                                                     "Flush Interior Look", True)
            ' Applied after the parts of an assembly are combined. "No" and "Component Back-Order"
            ' mark untagged parts to ship loose. Only other values let radius parts reach the
            ' production-line check.
            Dim strJInt_Applied As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                           "Casing-Jambs-Trim", _
                                                                           "Jambs Applied", True)
            Dim strJInt_Offset As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                          "Casing-Jambs-Trim", _
                                                                          "Offset Jambs", True)
            ' Only "Yes" matters. It drops the sill extension jamb on segments whose units have no
            ' mull on the sill side, while the adapter for that segment is still made.
            Dim strJInt_StoolPrep As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                             "Casing-Jambs-Trim", _
                                                                             "Stool Prep", True)
            ' Tested with StartsWith("Yes"), so any answer beginning with those letters rules out
            ' the perimeter part. The exception is a flush look of "Yes", which is checked first
            ' and forces the part.
            Dim strJInt_Individual As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                              "Casing-Jambs-Trim", _
                                                                              "Jamb All Units Individually to Full Jamb Depth", True)
            ' Only the stucco casing value is tested. It lowers both the base and the exterior
            ' depth by 1.25 for every entry on every side.
            Dim strCT_Exterior As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                          "Casing-Jambs-Trim", _
                                                                          "Exterior Casing/Accessories", True)
            ' Only "Yes" enables the kerf overlap test, and only for entries whose exterior depth
            ' is still equal to the value captured after the stucco step.
            Dim strWrap_KerfJambs As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                             "Casing-Jambs-Trim", _
                                                                             "Kerf Jambs", True)
            ' "Walk Out" changes three things for grouped and corner units: their head and sill
            ' parts are kept, their adapter part type stays "Transom Adapter", and Group entries
            ' do not reset their width to the full exterior depth.
            Dim strWrap_HeadAndSeatBoard As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                                    "Casing-Jambs-Trim", _
                                                                                    "Head and Seat Board", True)
            ' Its one tested value turns on bContainsVistaLuxe1Piece for the whole group once any
            ' unit of that series is present. That flag adds 0.375 to every positive exterior
            ' depth.
            Dim strWrap_InteriorFramePrep As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, _
                                                                                     "Casing-Jambs-Trim", _
                                                                                     "Interior Frame Prep", True)

            ' Color and species come from the first unit and are applied to every part made
            ' below.
            Dim strColor As String = GetSpeciesFinishColorDescription(common.Windows(0), "Extension Jambs", "Interior", True).ColorFinish
            ' Repeats the lookup made for the color, this time to read the species. Both values
            ' are written as instructions on every adapter, jamb and filler part, and the species
            ' also goes into each description.
            Dim strSpecies As String = GetSpeciesFinishColorDescription(common.Windows(0), "Extension Jambs", "Interior", True).Species

            ' Wrapping info for the whole group. Its segments drive the kerf overlap test and
            ' the filler neighbour search.
            Dim clsMilenixAdvWrapHelper As MilenixAdvancedWrappingInfo = _
                GetMilenixAdvancedWrappingInfo(SMG.WIDs)
            ' oSegs is the outline of the whole group. Index i of oSegsWindowLists and of
            ' oSegsWindowListsCW lists the units on segment i, so all three must be read with the
            ' same index. The kerf test and the filler neighbour search both rely on this.
            Dim oSegs As CompSegment() = clsMilenixAdvWrapHelper.oSegs
            Dim oSegsWindowLists As List(Of WindowList) = clsMilenixAdvWrapHelper.oSegsWindowLists
            Dim oSegsWindowListsCW As List(Of WindowList) = clsMilenixAdvWrapHelper.oSegsWindowListsCW

            ' Per-unit info shared across entries. The Window pass writes its assignments
            ' here, and the Group pass reads them.
            Dim clsSMGMilenixWoodXJBInfoWindow As Dictionary(Of AWindow, clsMilenixWoodXJBInfoWindow) = _
                WoodAddExtensionJambParts_GetMilenixWoodXJBInfoWindowForSMG(SMG)

            ' These flags are gathered over every unit in the group, not per side. One unit
            ' anywhere in the group therefore changes depths and part decisions on every side.
            Dim bContains12EX_21EX_32EX As Boolean = False
            ' Set only by inswing exterior doors outside that series. When set, the swinging-door
            ' path of the perimeter decision is closed for every side of the group.
            Dim bContainsInswingEntryDoors As Boolean = False 'not vistaluxe
            ' Set when any unit's frame thickness, or a floor-sill unit's sill answer, names 2
            ' 1/8". It selects the deeper of the two snapping band sets for inner flush-look
            ' entries.
            Dim bContains2_1_8Frames As Boolean = False
            ' Set the same way for 2 1/4". It selects the deeper snapping bands. It disables the
            ' minimum depth of 5 tied to bContainsHeritageSlidingDoor. It also enables the extra
            ' 1/32 depth for complementary products with the door flag.
            Dim bContains2_1_4Frames As Boolean = False
            ' When set without 2 1/4" frames, the exterior depth is raised to at least 5, the base
            ' becomes 5, and the sliding-door perimeter test compares against 5 instead of the
            ' base answer.
            Dim bContainsHeritageSlidingDoor As Boolean = False
            Dim bContainsRectangularSlidingDoor As Boolean = False
            Dim bContainsRectangularSlidingTransom As Boolean = False
            Dim bContainsSwingingDoorPerimiterOrOversize As Boolean = False
            ' Read only by the adapter choice for Window entries. It is one of the group-wide
            ' conditions that let a unit accepting an adapter actually get one.
            Dim bContains12EX_21EX_32EX_Rects As Boolean = False
            Dim bContainsRadiusSlidingTransom As Boolean = False
            Dim bContainsAllOtherProfilesInt As Boolean = False
            Dim bContainsVistaLuxeRectangular As Boolean = False
            Dim bContainsVistaLuxe As Boolean = False
            Dim bContainsVistaLuxeComplementaryProduct As Boolean = False
            Dim bContainsVivante As Boolean = False
            Dim bContainsCasements As Boolean = False
            Dim bContainsHungInt As Boolean = False
            Dim bContainsSlideInt As Boolean = False
            Dim bContains1_3_4EntryDoors As Boolean = False
            Dim bContainsTraditionalTransom As Boolean = False
            Dim bContainsVistaLuxe1Piece As Boolean = False
            ' Flags are only set here, never cleared, so unit order does not matter. One matching
            ' unit anywhere in WIDs is enough to change decisions on every side.
            For Each tempWindow As AWindow In SMG.WIDs
                ' Computed once per unit and reused by the series Select and by the exterior-door
                ' test below, so both agree on which units are complementary products.
                Dim bIsVistaLuxeComplementaryProduct As Boolean = CC_IsComplementaryProducts(tempWindow)
                ' Compares the series name against these literal strings. A unit whose series
                ' matches neither case sets none of the series flags, but it still feeds every
                ' other test in this loop.
                Select Case tempWindow.SeriesName
                    Case "VistaLuxe Collection"
                        bContainsVistaLuxe = True
                        If bIsVistaLuxeComplementaryProduct Then
                            bContainsVistaLuxeComplementaryProduct = True
                        Else
                            ' Every non-complementary unit of that series lands here, whatever its
                            ' shape. The perimeter test needs this flag together with the
                            ' complementary flag to use the complementary path.
                            bContainsVistaLuxeRectangular = True
                        End If
                        ' Depends on a wrapping answer, not on the unit, so every unit of that
                        ' series sets it when the answer matches. It adds 0.375 to the jamb
                        ' depth below.
                        If strWrap_InteriorFramePrep = "Include Wood Adapter for Drywall Return" Then
                            bContainsVistaLuxe1Piece = True
                        End If
                    Case "Vivante Windows and Doors"
                        bContainsVivante = True
                End Select
                ' Used only by the profile test at the end of this loop, where it qualifies one
                ' profile name.
                Dim bIsRadHead As Boolean = CC_IsRadiusHead(tempWindow)

                ' The sliding-door perimeter path needs both this flag and the sliding door
                ' transom flag below. Units of either kind can come from different sides of the
                ' group.
                If CC_IsSlidingDoor(tempWindow) Then
                    bContainsRectangularSlidingDoor = True
                End If
                If CC_IsSlidingDoorTransom(tempWindow) Then
                    bContainsRectangularSlidingTransom = True
                End If
                Dim bIsExtDoor As Boolean = CC_IsExteriorDoor(tempWindow)
                If bIsExtDoor Then
                    ' Set by every exterior door. The swinging-door perimeter path also needs no
                    ' inswing entry doors outside that series, plus a swinging door transom or a
                    ' casement-type unit somewhere in the group.
                    bContainsSwingingDoorPerimiterOrOversize = True
                    ' Every exterior door counts here except non-complementary units of that
                    ' series.
                    If Not (tempWindow.SeriesName = "VistaLuxe Collection" And Not bIsVistaLuxeComplementaryProduct) Then
                        bContains12EX_21EX_32EX_Rects = True
                    End If
                End If
                Dim bIsSwingingDoorTransom As Boolean = CC_IsSwingingDoorTransom(tempWindow)
                If bIsSwingingDoorTransom Then
                    ' Set by swinging door transoms whatever its name says. It feeds the
                    ' perimeter-part test for exterior doors.
                    bContainsRadiusSlidingTransom = True
                End If
                Dim strTarget_Model As String = GetQuestionCurrentBackEndValue(tempWindow, "Unit", "Model", True)
                Dim strT_FrameType As String = GetQuestionCurrentBackEndValue(tempWindow, _
                                                                              "Unit", _
                                                                              "Frame Type", True)
                Dim strT_Operation As String = GetQuestionCurrentBackEndValue(tempWindow, _
                                                                              "Unit", _
                                                                              "Operation", True)
                Dim strS_Operation As String = GetQuestionCurrentBackEndValue(tempWindow, _
                                                                              "Unit", _
                                                                              "Sidelite Operation", True)
                ' Feeds the frame-thickness test below, where a floor-sill unit can match through
                ' the sill answer instead of its own frame thickness.
                Dim bIsWindowWithFloorSill As Boolean = CC_IsWindowWithFloorSill(tempWindow)
                ' And binds tighter than Or in VB. This reads: an exterior door whose sidelite
                ' is not "Fixed - Direct Set", or a swinging door transom whose frame type is
                ' not "Direct Set". Both also require the series and "Inswing".
                If tempWindow.SeriesName = "VistaLuxe Collection" AndAlso strT_Operation = "Inswing" AndAlso _
                    (bIsExtDoor And strS_Operation <> "Fixed - Direct Set" Or _
                    bIsSwingingDoorTransom And strT_FrameType <> "Direct Set") Then
                    ' Once set, this flag closes the complementary-product perimeter path and
                    ' enables depth snapping for flush looks. It also makes complementary groups
                    ' take the exterior depth as their base, and with 2 1/4" frames it adds 1/32
                    ' to the depth.
                    bContains12EX_21EX_32EX = True
                End If
                If tempWindow.SeriesName <> "VistaLuxe Collection" AndAlso _
                    strT_Operation = "Inswing" Then
                    If bIsExtDoor Then
                        bContainsInswingEntryDoors = True
                    End If
                End If

                ' Compared as literal text including the inch mark. In VB source, "2 1/8""" is the
                ' text 2 1/8 followed by one double-quote character, so answers written without
                ' the mark do not match.
                Dim strT_FrameThickness As String = GetQuestionCurrentBackEndValue(tempWindow, _
                                                                                   "Unit", _
                                                                                   "Frame Thickness", True)
                ' And binds tighter than Or: either the frame thickness matches, or the unit
                ' has a floor sill and the sill answer mentions that thickness. The 2 1/8"
                ' test runs first, so one unit meeting both sets only that flag, but different
                ' units can set both flags.
                If strT_FrameThickness = "2 1/8""" Or bIsWindowWithFloorSill And strJInt_Sill.Contains("2 1/8""") Then
                    bContains2_1_8Frames = True
                ElseIf strT_FrameThickness = "2 1/4""" Or bIsWindowWithFloorSill And strJInt_Sill.Contains("2 1/4""") Then
                    bContains2_1_4Frames = True
                End If

                ' Repeats the sliding-door check already made for this unit at the top of the
                ' loop. Here it is combined with the series and clad profile tests.
                Dim bIsRectangularSlidingDoor As Boolean = CC_IsSlidingDoor(tempWindow)
                Dim strU_ShippedCladProfile As String = GetQuestionCurrentBackEndValue(tempWindow, "Unit", "Clad Profile", True)
                ' Counts only when the clad profile answer is anything but "Yes".
                If tempWindow.SeriesName = "Heritage Series" And bIsRectangularSlidingDoor And strU_ShippedCladProfile <> "Yes" Then
                    bContainsHeritageSlidingDoor = True
                End If

                ' Marks casements, awnings and casement-awning pictures. Only the swinging-door
                ' path of the perimeter decision reads it.
                If CC_IsCasement(tempWindow) Or _
                    CC_IsAwning(tempWindow) Or _
                    CC_IsCasementAwningPicture(tempWindow) Then
                    bContainsCasements = True
                End If

                If CC_IsDoubleHung(tempWindow) Or _
                    CC_IsSingleHung(tempWindow) Or _
                    CC_IsDoubleSingleHungStudio(tempWindow) Or _
                    CC_IsDoubleSlider(tempWindow) Or _
                    CC_IsTripleSlider(tempWindow) Then
                    bContainsHungInt = True
                End If

                If CC_IsSingleSliding(tempWindow) Or _
                    CC_IsDoubleSliding(tempWindow) Or _
                    CC_IsTripleSliding(tempWindow) Or _
                    CC_IsQuadSliding(tempWindow) Then
                    bContainsSlideInt = True
                End If

                Dim strUnitProfileWithPrefix As String = WoodAddExtensionJambParts_GetUnitProfileWithPrefix(tempWindow)
                ' And binds tighter than Or, so the shape and radius-head conditions apply
                ' only to the profile beside them.
                If strUnitProfileWithPrefix = "UDHDS" Or _
                    strUnitProfileWithPrefix = "URDHSS" And Not tempWindow.Shape = WindowTypes.Rectangle Or _
                    strUnitProfileWithPrefix = "C134SS-107" Or _
                    strUnitProfileWithPrefix = "CDHDS" And bIsRadHead Then
                    bContains1_3_4EntryDoors = True
                ElseIf bIsSwingingDoorTransom And strTarget_Model = "Match Traditional Profile" Or _
                    CC_IsDoubleSingleHungTransom(tempWindow) Then
                    bContainsTraditionalTransom = True
                End If
            Next

            ' Mull casing info for the whole group, used when the per-side groups are built.
            Dim hash_AllMulls_CasingInfo As Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo) = _
                                        CSSharedFunctions.GetInteriorMullCasingInfo(SMG)

            ' When no side lists come back for corner or grouped units, they are built here.
            ' Grouped gives one list per unit. Corner gives the first unit, then all middle
            ' units together, then the last. Four units W1..W4 become [W1], [W2, W3], [W4],
            ' two become [W1], [W2], and one gives only [W1].
            Dim oWindowListsPerSide As List(Of WindowList) = Corner_GetWindowListsPerSideFromSMG(SMG)
            If oWindowListsPerSide.Count = 0 AndAlso _
                (SMG.WIDs(0).ProductConfiguration = ProductConfigurations.Corner Or _
                SMG.WIDs(0).ProductConfiguration = ProductConfigurations.Grouped) Then
                Dim oSMGWindowLists As New List(Of WindowList)
                Dim oSMGWindowList As WindowList
                ' The configuration is read only from the first unit, so the whole group is split
                ' according to that unit's setting even if later units differ.
                If SMG.WIDs(0).ProductConfiguration = ProductConfigurations.Grouped Then
                    For Each tempWindow As AWindow In SMG.WIDs
                        oSMGWindowLists.Add(New WindowList(New AWindow() {tempWindow}))
                    Next
                ElseIf SMG.WIDs(0).ProductConfiguration = ProductConfigurations.Corner Then
                    oSMGWindowLists.Add(New WindowList(New AWindow() {SMG.WIDs(0)}))
                    ' With one or two units there are no middle units, so no middle list is made.
                    ' Two units give two sides, one per unit.
                    If SMG.WIDs.Count >= 3 Then
                        oSMGWindowList = New WindowList
                        For Each tempWindow As AWindow In SMG.WIDs
                            ' Units are compared by reference, and Or evaluates both tests. Every
                            ' unit that is neither the first nor the last joins the middle list,
                            ' in WIDs order.
                            If Not (tempWindow Is SMG.WIDs(0) Or tempWindow Is SMG.WIDs(SMG.WIDs.Count - 1)) Then
                                oSMGWindowList.Add(tempWindow)
                            End If
                        Next
                        ' Skips an empty middle list, so no side without units is added.
                        If oSMGWindowList.Count > 0 Then
                            oSMGWindowLists.Add(oSMGWindowList)
                        End If
                    End If
                    ' This check keeps a single-unit corner from listing the same unit twice.
                    If SMG.WIDs.Count > 1 Then
                        oSMGWindowLists.Add(New WindowList(New AWindow() {SMG.WIDs(SMG.WIDs.Count - 1)}))
                    End If
                End If
                ' Replacing the empty result here means the whole-group fallback below does not
                ' run for corner or grouped groups.
                oWindowListsPerSide = oSMGWindowLists
            End If

            ' Fallback: the whole group forms a single side.
            If oWindowListsPerSide.Count = 0 Then
                ' Reached when the side helper returned nothing and the first unit is neither
                ' corner nor grouped. The only side then has index 0, so it takes the first depth
                ' answer.
                oWindowListsPerSide.Add(SMG.WIDs)
            End If

            ' Collected across all sides, and read only by the filler pass at the end. A
            ' multi-unit group appears here both as a whole and as one list per unit.
            Dim oStandAloneWindowLists As New List(Of WindowList)
            ' The side index also picks the jamb depth answer. Side 1 uses "Jamb Depth 2" and
            ' side 2 uses "Jamb Depth 3" when answered. Side 0 and any side from 3 on use
            ' "Jamb Depth".
            For iSeg As Integer = 0 To oWindowListsPerSide.Count - 1
                'get the information for the part
                Dim oWindowListInfoList As New List(Of clsMilenixWoodXJBInfoWindowList)
                ' Holds only the groups built for the current side. It restarts for each side, so
                ' the duplicate check below looks only within one side.
                Dim oWindowListsTempList As New List(Of WindowList)
                ' Each unit goes into at most one group. A unit already inside an earlier
                ' group is skipped, and the helper builds a new group starting from each
                ' remaining unit.
                For Each oWindow As AWindow In oWindowListsPerSide(iSeg)
                    ' Set to False when any group already built on this side contains this unit,
                    ' compared by reference.
                    Dim bAddWindowNewGroup As Boolean = True
                    For Each oWindowList As WindowList In oWindowListsTempList
                        For Each tempWindow As AWindow In oWindowList
                            If tempWindow Is oWindow Then
                                bAddWindowNewGroup = False
                            End If
                        Next
                    Next
                    If bAddWindowNewGroup Then
                        ' The returned group can hold further units of the side besides oWindow.
                        ' Those units then fail the check above and start no group of their own,
                        ' so groups are seeded in the side list's order.
                        oWindowListsTempList.Add(WoodAddExtensionJambParts_CreateXJBWindowList(oWindow, SMG, oWindowListsPerSide(iSeg), hash_AllMulls_CasingInfo))
                    End If
                Next
                ' Stand-alone lists are every group plus each unit of a multi-unit group on
                ' its own. Only the filler pass uses them.
                oStandAloneWindowLists.AddRange(oWindowListsTempList)
                ' Builds one Window entry per unit of every group, in group order. All of them are
                ' added before any Group entry.
                For Each oWindowList As WindowList In oWindowListsTempList
                    For Each oWindow As AWindow In oWindowList
                        Dim oUsedWindowList As New WindowList
                        oUsedWindowList.Add(oWindow)

                        ' One Window entry per unit, with its group as parent, so unit-level
                        ' adapters and two-piece frames are decided before group parts.
                        Dim oClsInfoWindowList As New clsMilenixWoodXJBInfoWindowList
                        ' The entry's own list holds only this unit, and its parent is the group
                        ' the unit belongs to. The Window branch below needs both: the unit for
                        ' its flags and the parent's size for the two-piece rule.
                        oClsInfoWindowList.oWList = oUsedWindowList
                        oClsInfoWindowList.oParentWList = oWindowList
                        oClsInfoWindowList.strWListName = "Window"
                        oWindowListInfoList.Add(oClsInfoWindowList)

                        ' A single-unit group already sits in the stand-alone list as the group
                        ' itself. Only units of larger groups are added again on their own, so no
                        ' single-unit list is added twice.
                        If oWindowList.Count > 1 Then
                            oStandAloneWindowLists.Add(oUsedWindowList)
                        End If
                    Next
                Next

                ' Window entries are added before Group entries, and the single Perimeter
                ' entry goes last. The Window pass records two-piece and adapter assignments
                ' in the shared per-unit info, and the Group pass reads them back, so this
                ' order must not change.
                For Each oWindowList As WindowList In oWindowListsTempList
                    ' Each group becomes a Group entry whose parent is the whole side list.
                    Dim oClsInfoWindowList As New clsMilenixWoodXJBInfoWindowList
                    oClsInfoWindowList.oWList = oWindowList
                    oClsInfoWindowList.oParentWList = oWindowListsPerSide(iSeg)
                    oClsInfoWindowList.strWListName = "Group"
                    oWindowListInfoList.Add(oClsInfoWindowList)
                Next
                ' The Perimeter entry covers every unit of the side and has no parent list. It is
                ' skipped later unless the side gets a perimeter part.
                Dim oClsInfoWindowListALL As New clsMilenixWoodXJBInfoWindowList
                oClsInfoWindowListALL.oWList = oWindowListsPerSide(iSeg)
                oClsInfoWindowListALL.oParentWList = Nothing
                oClsInfoWindowListALL.strWListName = "Perimeter"
                oWindowListInfoList.Add(oClsInfoWindowListALL)

                ' Decides whether a side gets an outer Perimeter part around all its units. A
                ' flush interior look of "Yes" forces it. Otherwise it is ruled out by the
                ' series flags tested here or by an "individually" answer starting with "Yes".
                ' The remaining cases need the jamb depth to exceed a threshold.
                Dim bHasPerimeterSidePart As Boolean = False
                If strJInt_FlushInteriorLook = "Yes" Then
                    bHasPerimeterSidePart = True
                ElseIf Not (bContainsVivante Or _
                    bContainsVistaLuxe And Not bContainsVistaLuxeComplementaryProduct Or _
                    strJInt_Individual.StartsWith("Yes")) Then
                    ' Needs both complementary and non-complementary units of that series in the
                    ' group, and no inswing door or transom flagged by bContains12EX_21EX_32EX.
                    If bContainsVistaLuxeComplementaryProduct AndAlso _
                        bContainsVistaLuxeRectangular AndAlso _
                        Not bContains12EX_21EX_32EX Then
                        ' The numeric jamb depth must be strictly greater than the base, so
                        ' equal depths give no perimeter part.
                        If Frac2Num(strJInt_Depth) > Frac2Num(strJInt_BaseAngle) Then
                            ' For example, a base answer of 4.5625 with a depth answer of 6.5625
                            ' passes. A depth answer of 4.5625 equals the base and fails.
                            bHasPerimeterSidePart = True
                        End If
                    ElseIf bContainsRectangularSlidingDoor And bContainsRectangularSlidingTransom Then
                        If bContainsHeritageSlidingDoor And Not bContains2_1_4Frames Then
                            ' This combination compares against a fixed 5.0 instead of the
                            ' base depth, matching the clamp of both depths to 5 further down.
                            If Frac2Num(strJInt_Depth) > 5.0 Then
                                bHasPerimeterSidePart = True
                            End If
                        ElseIf Frac2Num(strJInt_Depth) > Frac2Num(strJInt_BaseAngle) Then
                            bHasPerimeterSidePart = True
                        End If
                    ElseIf bContainsSwingingDoorPerimiterOrOversize And Not bContainsInswingEntryDoors And _
                        (bContainsRadiusSlidingTransom Or bContainsCasements) Then
                        If Frac2Num(strJInt_Depth) > Frac2Num(strJInt_BaseAngle) Then
                            bHasPerimeterSidePart = True
                        End If
                    End If
                End If

                ' Each entry builds its own assembly, flags, depths and width from scratch.
                ' Between entries, only the shared per-unit info, oMInstList, oGSettings and the
                ' filler list carry over.
                For Each oClsInfoWindowList As clsMilenixWoodXJBInfoWindowList In oWindowListInfoList
                    ' The Perimeter entry is always listed but produces parts only when the
                    ' side has a perimeter part.
                    If oClsInfoWindowList.strWListName = "Perimeter" And Not bHasPerimeterSidePart Then
                        Continue For
                    End If
                    ' The Window branch can turn off the jamb and the Group branch the adapter.
                    ' Both default to on, so a Perimeter entry makes both kinds whenever the
                    ' settings call gives them a profile.
                    Dim bCreateBasicExtensionJambPart As Boolean = True
                    Dim bCreateBasicTrimAdapterPart As Boolean = True
                    ' Each entry gets a new assembly. Empty assemblies are dropped later, and
                    ' kept ones may get a number appended.
                    Dim oAsmblyBOM As New MultilevelBom("Extension Jambs", 1)

                    ' Names are VisualIndicator values joined with ", " in list order. Units A, B
                    ' and C give "A, B, C".
                    Dim strUnitsName As String = ""
                    For Each tempWindow As AWindow In oClsInfoWindowList.oWList
                        If strUnitsName <> "" Then
                            strUnitsName &= ", "
                        End If
                        strUnitsName &= tempWindow.VisualIndicator
                    Next
                    ' Records which units the assembly serves before any part is added. The
                    ' assembly keeps it even if it later ends up empty and is dropped.
                    AddNewAssembyInstruction(oAsmblyBOM, _
                                             "Assembly For Units", _
                                             strUnitsName)

                    Dim bContainsFoldingDoor As Boolean = False
                    Dim bContainsFoldingWindow As Boolean = False
                    Dim bContainsSlidingDoor As Boolean = False
                    Dim bContainsSlidingDoorTransom As Boolean = False
                    Dim bContainsExteriorDoor As Boolean = False
                    Dim bContainsSwingingDoorTransom As Boolean = False
                    Dim bContainsMultiSlider As Boolean = False
                    Dim bIsRecessedDoorSill As Boolean = strJInt_Jambs.Contains("Recessed")
                    Dim bContainsHeritage As Boolean = False
                    Dim bContainsCladProfile As Boolean = False
                    Dim bListContainsVistaLuxe As Boolean = False
                    Dim bListContainsVivante As Boolean = False
                    Dim bContainsComplementaryProduct As Boolean = False
                    Dim dMinExtJambWidth As Single = 0
                    Dim dMaxExtJambWidth As Single = 0
                    Dim dMinAdapterWidth As Single = 0
                    Dim dMaxAdapterWidth As Single = 0
                    Dim bContainsExtLeftPocketDoorWindow As Boolean = False
                    Dim bContainsExtRightPocketDoorWindow As Boolean = False
                    Dim bContainsVistaLuxeInswingDoor As Boolean = False
                    Dim bContainsShapedUnit As Boolean = False
                    Dim bContainsCasementAwning As Boolean = False
                    Dim bContainsCasementAwningTransom As Boolean = False
                    Dim bContainsHungOrSlider As Boolean = False
                    Dim bContainsDoubleSingleHungTransom As Boolean = False
                    ' These flags cover only this entry's units, unlike the group-wide flags
                    ' above, and several tests below mix the two sets.
                    For Each tempWindow As AWindow In oClsInfoWindowList.oWList
                        Select Case tempWindow.SeriesName
                            Case "Heritage Series"
                                bContainsHeritage = True
                            Case "VistaLuxe Collection"
                                bListContainsVistaLuxe = True
                            Case "Vivante Windows and Doors"
                                bListContainsVivante = True
                        End Select

                        If tempWindow.Shape <> WindowTypes.Rectangle Then
                            bContainsShapedUnit = True
                        End If
                        Dim strU_ShippedCladProfile As String = GetQuestionCurrentBackEndValue(tempWindow, "Unit", "Clad Profile", True)
                        If strU_ShippedCladProfile = "Yes" Then
                            bContainsCladProfile = True
                        End If

                        If CC_IsFoldingDoor(tempWindow) Then
                            bContainsFoldingDoor = True
                        End If
                        If CC_IsFoldingWindow(tempWindow) Then
                            bContainsFoldingWindow = True
                        End If
                        If CC_IsSlidingDoor(tempWindow) Then
                            bContainsSlidingDoor = True
                        End If
                        If CC_IsCasementAwningTransom(tempWindow) Then
                            bContainsCasementAwningTransom = True
                        End If
                        If CC_IsDoubleSingleHungTransom(tempWindow) Then
                            bContainsDoubleSingleHungTransom = True
                        End If
                        If CC_IsSlidingDoorTransom(tempWindow) Then
                            bContainsSlidingDoorTransom = True
                        End If
                        ' One multi-slider anywhere in the entry switches the whole entry's width
                        ' to the build-up answer.
                        If CC_IsMultiSlide(tempWindow) Then
                            bContainsMultiSlider = True
                        End If
                        ' Read by the joint-length adjustment and by the connection barb count. It
                        ' is separate from the group-wide complementary flag, which drives the
                        ' depths.
                        If CC_IsComplementaryProducts(tempWindow) Then
                            bContainsComplementaryProduct = True
                        End If

                        If CC_IsCasement(tempWindow) Or _
                            CC_IsAwning(tempWindow) Or _
                            CC_IsCasementAwningPicture(tempWindow) Then
                            bContainsCasementAwning = True
                        End If
                        If CC_IsDoubleHung(tempWindow) Or _
                            CC_IsSingleHung(tempWindow) Or _
                            CC_IsDoubleSingleHungStudio(tempWindow) Or _
                            CC_IsDoubleSlider(tempWindow) Or _
                            CC_IsTripleSlider(tempWindow) Then
                            bContainsHungOrSlider = True
                        End If
                        ' With a door in the entry, the base keeps its earlier value instead of
                        ' the unit's basic depth. When the side has a perimeter part, the entry's
                        ' inner parts are also dropped unless either group-wide series flag is
                        ' set.
                        Dim bIsExteriorDoor As Boolean = CC_IsExteriorDoor(tempWindow)
                        If bIsExteriorDoor Then
                            bContainsExteriorDoor = True
                        End If
                        Dim bIsSwingingTransom As Boolean = CC_IsSwingingDoorTransom(tempWindow)
                        If bIsSwingingTransom Then
                            bContainsSwingingDoorTransom = True
                        End If
                        Dim strT_FrameType As String = GetQuestionCurrentBackEndValue(tempWindow, "Unit", "Frame Type", True)
                        Dim strT_Operation As String = GetQuestionCurrentBackEndValue(tempWindow, "Unit", "Operation", True)
                        Dim strS_Operation As String = GetQuestionCurrentBackEndValue(tempWindow, "Unit", "Sidelite Operation", True)
                        ' The same test as the group-wide bContains12EX_21EX_32EX, restricted to
                        ' this entry's units. It keeps the default base instead of 2.8125 and can
                        ' stop the entry from producing parts at all.
                        If tempWindow.SeriesName = "VistaLuxe Collection" AndAlso strT_Operation = "Inswing" AndAlso _
                            (bIsExteriorDoor And strS_Operation <> "Fixed - Direct Set" Or _
                            bIsSwingingTransom And strT_FrameType <> "Direct Set") Then
                            bContainsVistaLuxeInswingDoor = True
                        End If
                        ' Only the three pocket values tested set the flags. Any other answer
                        ' leaves both False, so multi-slider side parts are kept.
                        Dim strT_Pocket As String = GetQuestionCurrentBackEndValue(tempWindow, "Unit", "Pocket", True)
                        ' "Pocket on Both Sides" sets both flags.
                        If strT_Pocket = "Pocket on Both Sides" Or strT_Pocket = "Pocket on Left - OSV" Then
                            bContainsExtLeftPocketDoorWindow = True
                        End If
                        If strT_Pocket = "Pocket on Both Sides" Or strT_Pocket = "Pocket on Right - OSV" Then
                            bContainsExtRightPocketDoorWindow = True
                        End If
                    Next

                    ' Example: with no series, stucco or snapping adjustments and the base
                    ' kept, a depth of 6.5625 over a base of 4.5625 gives a jamb width of 2.0
                    ' further down.
                    Dim dXJBBaseJambDepth As Single = CSng(Frac2Num(strJInt_BaseAngle))
                    ' All three depth answers are parsed for every entry, though only one of them
                    ' is chosen as the exterior depth below.
                    Dim dJambDepth1 As Single = CSng(Frac2Num(strJInt_Depth))
                    Dim dJambDepth2 As Single = CSng(Frac2Num(strJInt_Depth2))
                    Dim dJambDepth3 As Single = CSng(Frac2Num(strJInt_Depth3))
                    ' Starts from the first depth. Sides 1 and 2 replace it below when their own
                    ' answer is not empty.
                    Dim dXJBExtDepth As Single = dJambDepth1
                    ' An empty "Jamb Depth 2" or "Jamb Depth 3" answer falls back to the first
                    ' depth.
                    If iSeg = 1 And strJInt_Depth2 <> "" Then
                        dXJBExtDepth = dJambDepth2
                    ElseIf iSeg = 2 And strJInt_Depth3 <> "" Then
                        dXJBExtDepth = dJambDepth3
                    End If
                    ' The series and frame adjustments apply only to a positive depth. The
                    ' stucco reduction below applies regardless.
                    If dXJBExtDepth > 0 Then
                        If bContainsVistaLuxe1Piece Then
                            ' For example, a depth of 5.5 becomes 5.875.
                            dXJBExtDepth += 0.375
                        End If
                        ' Raises a shallower depth to a minimum of 5 for this sliding door
                        ' combination. The base is also set to 5 further down.
                        If bContainsHeritageSlidingDoor And Not bContains2_1_4Frames And dXJBExtDepth < 5 Then
                            ' For example, 4.5625 becomes 5, while 5.5 is left unchanged because
                            ' it is already at least 5.
                            dXJBExtDepth = 5
                        End If
                        If bContainsVistaLuxeComplementaryProduct Then
                            If bContains12EX_21EX_32EX Then
                                If bContains2_1_4Frames Then
                                    ' Adds 1/32 for a complementary product group that has the
                                    ' door flag and 2 1/4" frames.
                                    dXJBExtDepth += 0.03125
                                End If
                            End If
                        End If
                    End If
                    ' Base and exterior depth both drop by 1.25, so the width they give is
                    ' unchanged unless one of them is later replaced.
                    If strCT_Exterior = "Stucco Casing (B8329)" Then
                        dXJBBaseJambDepth += -1.25
                        dXJBExtDepth += -1.25
                    End If
                    ' Captured after the stucco reduction but before the snapping and base
                    ' substitution below. Any later change to the exterior depth makes the
                    ' comparison further down false, and that skips the kerf overlap test.
                    Dim dXJBExtDepthOriginal As Single = dXJBExtDepth
                    ' Inner entries of a flush look with a perimeter part snap to one of three
                    ' fixed depths. Subtract 0.3125 from the depth and pick the band. With 2
                    ' 1/8" or 2 1/4" frames, 6.5 becomes 6.1875, which is below 6.9375, so the
                    ' depth is 5.9375. Otherwise 6.1875 is at or above 5.5625 but below
                    ' 6.5625, giving 5.5625.
                    If bContains12EX_21EX_32EX AndAlso strJInt_FlushInteriorLook = "Yes" And bHasPerimeterSidePart And _
                        Not oClsInfoWindowList.strWListName = "Perimeter" Then
                        ' Works on a copy, so the 0.3125 is subtracted only for choosing the band.
                        ' The depth itself is set to the chosen band value.
                        Dim dTempAdapterAndToleranceWidth As Single = dXJBExtDepth
                        dTempAdapterAndToleranceWidth -= 0.3125
                        If bContains2_1_8Frames Or bContains2_1_4Frames Then
                            ' Case Is tests run top to bottom and the first true one wins, so each
                            ' band includes its lower edge. A value of 5.9375 gives 5.9375, and
                            ' 6.9375 falls to Case Else and gives 6.9375.
                            Select Case dTempAdapterAndToleranceWidth
                                Case Is < 5.9375
                                    dXJBExtDepth = 4.9375
                                Case Is < 6.9375
                                    dXJBExtDepth = 5.9375
                                Case Else
                                    dXJBExtDepth = 6.9375
                            End Select
                        Else
                            ' These bands sit 0.375 lower than the frame-thickness bands above. A
                            ' value of 5.0 gives 4.5625, and 6.0 gives 5.5625.
                            Select Case dTempAdapterAndToleranceWidth
                                Case Is < 5.5625
                                    dXJBExtDepth = 4.5625
                                Case Is < 6.5625
                                    dXJBExtDepth = 5.5625
                                Case Else
                                    dXJBExtDepth = 6.5625
                            End Select
                        End If
                    End If
                    ' Non-complementary lists of that series take a fixed base of 2.8125. The
                    ' exception is a list holding an inswing door that is not the Perimeter
                    ' entry of a side with a perimeter part.
                    If bListContainsVistaLuxe And Not bContainsVistaLuxeComplementaryProduct Then
                        If Not (bContainsVistaLuxeInswingDoor And _
                            (Not bHasPerimeterSidePart Or Not oClsInfoWindowList.strWListName = "Perimeter")) Then
                            dXJBBaseJambDepth = 2.8125
                        End If
                    ElseIf Not bListContainsVivante Then
                        ' Pairs with the raise to 5 above. A depth raised from below 5 gives a
                        ' width of 0, while a depth of 6.0 gives 1.0, unless a later step here
                        ' replaces one of the two values.
                        If bContainsHeritageSlidingDoor And Not bContains2_1_4Frames Then
                            dXJBBaseJambDepth = 5
                        End If
                        ' The base equals the exterior depth here, so the width is 0 unless a
                        ' later step changes one of them.
                        If bContainsVistaLuxeComplementaryProduct Then
                            If bContains12EX_21EX_32EX Then
                                dXJBBaseJambDepth = dXJBExtDepth
                            End If
                        End If
                        ' Order matters here. The exterior depth takes the current base before
                        ' the basic-depth call below may replace the base. So for an inner
                        ' entry with a perimeter part and no doors, the width becomes the old
                        ' base minus the first unit's basic depth.
                        If bHasPerimeterSidePart And Not oClsInfoWindowList.strWListName = "Perimeter" Then
                            dXJBExtDepth = dXJBBaseJambDepth
                        End If
                        If Not (bHasPerimeterSidePart And oClsInfoWindowList.strWListName = "Perimeter") AndAlso _
                            Not (bContainsExteriorDoor Or bContainsSlidingDoor) Then
                            ' Uses only the entry's first unit. It is skipped for entries with
                            ' doors and for the Perimeter entry of a side with a perimeter
                            ' part.
                            dXJBBaseJambDepth = WoodAddExtensionJambParts_GetBasicJambDepth(oClsInfoWindowList.oWList(0), True)
                        End If
                    End If
                    ' The later branches can still overwrite this width: the two-piece Window
                    ' rule, the Group-entry rules, and the 2.8125-base adjustment.
                    Dim dXJBWidth As Single = 0
                    ' Multi-sliders take their width from the build-up answer instead of the
                    ' depth difference. "None" or an empty answer leaves 0, which passes the
                    ' width gate only when the tolerance is negative.
                    If bContainsMultiSlider Then
                        If Not (strJInt_Buildup = "None" Or strJInt_Buildup = "") Then
                            ' For example, a build-up answer parsed as 0.75 gives a width of 0.75,
                            ' whatever the two depths are.
                            dXJBWidth = CSng(Frac2Num(strJInt_Buildup))
                        End If
                    Else
                        dXJBWidth = dXJBExtDepth - dXJBBaseJambDepth
                    End If
                    ' This is an exact equality test on Single values. Only the snapping bands and
                    ' the copy of the base into the exterior depth can make it False, because both
                    ' run after the snapshot. The Window-branch changes come later and do not
                    ' count.
                    Dim bXJBDepthUnchanged As Boolean = (dXJBExtDepth = dXJBExtDepthOriginal)
                    ' Passed on to every settings call this entry makes, together with the width,
                    ' base, exterior depth and tolerance.
                    Dim bHaveAdapter_DeepSet As Boolean = False
                    Dim dDeepSetAdjustment As Single = 0
                    ' Runs only for non-complementary lists of that series whose base is
                    ' exactly 2.8125. The width grows by 1/32 and the base drops by 1/32. A
                    ' width of 0.5 or less also gets a -1/32 offset and raises the deep-set
                    ' adapter flag, so 0.5 stays 0.5, while 1.0 becomes 1.03125.
                    If bListContainsVistaLuxe And Not bContainsVistaLuxeComplementaryProduct And dXJBWidth > 0 And dXJBBaseJambDepth = 2.8125 Then
                        If dXJBWidth <= 0.5 Then
                            dDeepSetAdjustment = -0.03125
                            bHaveAdapter_DeepSet = True
                        End If
                        dXJBWidth += 0.03125 + dDeepSetAdjustment
                        ' For example, with a width of 0.75 the width becomes 0.78125 and the base
                        ' 2.78125. Base plus width stays 3.5625.
                        dXJBBaseJambDepth -= 0.03125
                    End If
                    ' Taken from the common being processed for every entry, including entries
                    ' whose units belong to other commons. A two-piece Window entry replaces it
                    ' with 0.
                    Dim dXJBTolerance As Single = WoodAddExtensionJambParts_GetXJBTolerance(common)

                    ' A Window entry yields parts only when its unit takes a two-piece frame
                    ' or an adapter. A two-piece frame recomputes the depths from the unit
                    ' itself and zeroes the tolerance. An adapter alone suppresses the
                    ' extension jamb and keeps only the trim adapter.
                    If oClsInfoWindowList.strWListName = "Window" Then
                        ' Both stay False unless the shared per-unit info allows them. If both
                        ' stay False, the Window entry is skipped.
                        Dim bUseTwoPiece As Boolean = False
                        Dim bUseAdapter As Boolean = False
                        ' Window entries always hold exactly one unit and a parent group, as built
                        ' above, so this test passes for every one of them.
                        If oClsInfoWindowList.oWList.Count = 1 AndAlso oClsInfoWindowList.oParentWList IsNot Nothing Then
                            Dim oCurrentWindow As AWindow = oClsInfoWindowList.oWList(0)
                            ' A unit missing from the shared info gets neither option, so its
                            ' Window entry produces nothing.
                            If clsSMGMilenixWoodXJBInfoWindow.ContainsKey(oCurrentWindow) Then
                                Dim clsCurrentUnitInfo As clsMilenixWoodXJBInfoWindow = clsSMGMilenixWoodXJBInfoWindow(oCurrentWindow)
                                ' A two-piece frame is considered only when the unit shares
                                ' its group with another unit.
                                If clsCurrentUnitInfo.bTwoPieceFrame AndAlso oClsInfoWindowList.oParentWList.Count > 1 Then
                                    For Each oOtherWindow As AWindow In SMG.WIDs
                                        ' Looks for any unit in the whole group that is
                                        ' neither boxed individually nor using frame-allocated
                                        ' jambs. This unit takes the two-piece frame if forced
                                        ' to, or if its base depth is shallower than that
                                        ' unit's. The first match ends the search.
                                        If clsSMGMilenixWoodXJBInfoWindow.ContainsKey(oOtherWindow) AndAlso _
                                            Not (clsSMGMilenixWoodXJBInfoWindow(oOtherWindow).bBoxedIndividually Or _
                                            clsSMGMilenixWoodXJBInfoWindow(oOtherWindow).bFrameAllocatedJambs) Then
                                            If clsSMGMilenixWoodXJBInfoWindow(oCurrentWindow).bTwoPieceFrame_ForceIfMull _
                                                OrElse clsSMGMilenixWoodXJBInfoWindow(oCurrentWindow).sBaseJambDepth < clsSMGMilenixWoodXJBInfoWindow(oOtherWindow).sBaseJambDepth Then
                                                'this window uses a two piece frame so that the other part abuts it
                                                bUseTwoPiece = True
                                                ' Recorded in the shared info so the Group entry for
                                                ' this unit starts its base at the same unit depth
                                                ' this entry uses as its exterior depth.
                                                clsCurrentUnitInfo.bTwoPieceFrame_AssignedToWindow = True
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                                ' Accepting an adapter is not enough on its own. The group also
                                ' needs exterior door rectangles, a rectangular sliding door or a
                                ' complementary product, or the unit's profile must contain
                                ' "MDSS".
                                If clsCurrentUnitInfo.bAcceptsAdapter AndAlso _
                                    (bContains12EX_21EX_32EX_Rects Or bContainsRectangularSlidingDoor Or _
                                    clsCurrentUnitInfo.strUnitProfileWithPrefix.Contains("MDSS") Or _
                                    bContainsVistaLuxeComplementaryProduct) Then
                                    bUseAdapter = True
                                    ' Recorded so the Group entry skips its own trim adapter
                                    ' for this unit.
                                    clsCurrentUnitInfo.bAcceptsAdapter_AssignedToWindow = True
                                End If
                            End If
                        End If
                        If bUseTwoPiece Then
                            ' Both depths come from the unit itself, and the tolerance is
                            ' zeroed so any positive width gets a part.
                            dXJBExtDepth = WoodAddExtensionJambParts_GetBasicJambDepth(oClsInfoWindowList.oWList(0), False)
                            dXJBBaseJambDepth = WoodAddExtensionJambParts_GetBasicJambDepth(oClsInfoWindowList.oWList(0), True)
                            dXJBWidth = dXJBExtDepth - dXJBBaseJambDepth
                            dXJBTolerance = 0
                        Else
                            ' A unit with neither option makes no Window-entry parts. Its assembly
                            ' stays empty and is not kept.
                            If Not bUseAdapter Then
                                Continue For
                            End If
                            bCreateBasicExtensionJambPart = False
                        End If
                    ElseIf oClsInfoWindowList.strWListName <> "Window" Then
                        For Each tempWindow As AWindow In oClsInfoWindowList.oWList
                            Dim oFirstWindow As AWindow = oClsInfoWindowList.oWList(0)
                            If clsSMGMilenixWoodXJBInfoWindow.ContainsKey(oFirstWindow) Then
                                Dim clsFirstUnitInfo As clsMilenixWoodXJBInfoWindow = clsSMGMilenixWoodXJBInfoWindow(oFirstWindow)
                                ' Uses the same unit-depth call the two-piece Window entry
                                ' used for its exterior depth, so the group part's width is
                                ' measured from that depth. Only the entry's first unit is
                                ' consulted.
                                If clsFirstUnitInfo.bTwoPieceFrame_AssignedToWindow Then
                                    ' For example, an exterior depth of 6.5625 and a unit depth of
                                    ' 4.5625 give a width of 2.0 for the Group entry.
                                    dXJBBaseJambDepth = WoodAddExtensionJambParts_GetBasicJambDepth(oClsInfoWindowList.oWList(0), False)
                                    dXJBWidth = dXJBExtDepth - dXJBBaseJambDepth
                                ElseIf clsFirstUnitInfo.bAcceptsAdapter_AssignedToWindow Then
                                    bCreateBasicTrimAdapterPart = False
                                ElseIf (tempWindow.ProductConfiguration = ProductConfigurations.Corner Or _
                                    tempWindow.ProductConfiguration = ProductConfigurations.Grouped) And _
                                    Not strWrap_HeadAndSeatBoard = "Walk Out" AndAlso _
                                    Not (tempWindow.ParentWindowset.BaseProductType = ProductTypes.Sloped_Frame And dXJBWidth <= 0) Then
                                    dXJBWidth = dXJBExtDepth
                                End If
                            End If
                        Next
                    End If

                    ' Main gate for an entry's parts: the width must exceed the tolerance. An
                    ' entry whose units include an inswing door of that series also gets no
                    ' parts, unless it is the Perimeter entry of a side with a perimeter part.
                    ' The same test decides the fixed 2.8125 base above.
                    If dXJBWidth > dXJBTolerance And _
                        Not (bContainsVistaLuxeInswingDoor And _
                        (Not bHasPerimeterSidePart Or Not oClsInfoWindowList.strWListName = "Perimeter")) Then
                        ' Segments are recomputed for this entry's units alone. A Window entry's
                        ' parts therefore follow one unit's outline, and a Perimeter entry's parts
                        ' follow the whole side.
                        Dim clsAdvWrapHelper As MilenixAdvancedWrappingInfo = _
                            GetMilenixAdvancedWrappingInfo(oClsInfoWindowList.oWList)
                        Dim oGSegs As CompSegment() = clsAdvWrapHelper.oSegs
                        Dim oSegsWinList As List(Of WindowList) = clsAdvWrapHelper.oSegsWindowLists
                        Dim oSegsWinListCW As List(Of WindowList) = clsAdvWrapHelper.oSegsWindowListsCW
                        ' Without an outline, the entry produces no parts, and its empty assembly
                        ' is then not kept.
                        If oGSegs Is Nothing Then
                            Continue For
                        End If

                        ' Segments of the whole side, used to drop inner parts that lie on the
                        ' side's outer edge when a perimeter part exists.
                        Dim oSideSegs As CompSegment() = RotateCompSegments( _
                            GetConfigurationsCompSegs_ADPTempWorkaround(oWindowListsPerSide(iSeg), False, False, True))

                        ' Both lists are filled by the info call below, index for index with
                        ' oGSegs.
                        Dim slist_PartNames As New List(Of String)
                        Dim slist_CmbndGeoBomGrpNames As New List(Of String)

                        'Determine configuration, ordering and name of GeoBom Segs
                        CreatePartGeoBom_CombineGeoBomParts_GetInfo(oGSegs, slist_PartNames, slist_CmbndGeoBomGrpNames)
                        ' One pass per outline segment. Every list read in this pass uses the
                        ' segment's index, except the previous and next lookups.
                        For iGSeg As Integer = 0 To oGSegs.Length - 1
                            Dim oGSeg As CompSegment = oGSegs(iGSeg)
                            Dim oSegsWinList_gSeg As WindowList = oSegsWinList(iGSeg)
                            Dim oSegsWinListCW_gSeg As WindowList = oSegsWinListCW(iGSeg)
                            ' From here on the orientation is compared as text. The names tested
                            ' are Head, Sill, LeftSide and RightSide.
                            Dim strOrientation As String = oGSeg.Orientation.ToString
                            ' The neighbouring segments are used to count connected sides and
                            ' to copy their end settings onto this part.
                            Dim iPrevSeg As Integer = GetPrevSegIndex(iGSeg, oGSegs, oSegsWinList)
                            Dim oPrevGSeg As CompSegment = oGSegs(iPrevSeg)
                            Dim oSegsWinList_PrevGSeg As WindowList = oSegsWinList(iPrevSeg)
                            Dim oSegsWinListCW_PrevGSeg As WindowList = oSegsWinListCW(iPrevSeg)
                            Dim strPrevOrientation As String = oPrevGSeg.Orientation.ToString
                            Dim iNextSeg As Integer = GetNextSegIndex(iGSeg, oGSegs, oSegsWinList)
                            Dim oNextGSeg As CompSegment = oGSegs(iNextSeg)
                            Dim oSegsWinList_NextGSeg As WindowList = oSegsWinList(iNextSeg)
                            Dim oSegsWinListCW_NextGSeg As WindowList = oSegsWinListCW(iNextSeg)
                            Dim strNextOrientation As String = oNextGSeg.Orientation.ToString

                            ' An empty combined-group name means the segment gets no
                            ' GeoBomSegJoinCWIndex instruction.
                            Dim strCurrentjPartNames As String = slist_PartNames(iGSeg)
                            Dim strCmbndGeoBomGrpName As String = slist_CmbndGeoBomGrpNames(iGSeg)

                            ' The corner values stay 0 unless a head or sill segment has a covered
                            ' corner at its first or last unit. Side segments never set them.
                            Dim bSideLeftCornerCoveredByWidow As Boolean = False
                            Dim bCornerJamb_Side1TurnedOffExteriorDepthAdjustment As Boolean = False
                            Dim dMiteredAllowanceSideOffsetSide1 As Single = 0
                            Dim dCornerJamb_Side1OriginalCutAngleInDegrees As Single = 0
                            Dim dCornerJamb_Side1OriginalUnitBevel As Single = 0
                            Dim bSideRightCornerCoveredByWidow As Boolean = False
                            Dim bCornerJamb_Side2TurnedOffExteriorDepthAdjustment As Boolean = False
                            Dim dMiteredAllowanceSideOffsetSide2 As Single = 0
                            Dim dCornerJamb_Side2OriginalCutAngleInDegrees As Single = 0
                            Dim dCornerJamb_Side2OriginalUnitBevel As Single = 0

                            Select Case strOrientation
                                Case "Head", "Sill"
                                    ' Only the first unit can cover the left corner, and only
                                    ' the last unit the right corner.
                                    For iInd As Integer = 0 To oSegsWinList_gSeg.Count - 1
                                        ' These tests mark units whose corner lies on that side.
                                        ' Grouped and corner units can also be marked by their
                                        ' side mulls just below.
                                        Dim bWindowCoveringOrientation_Side1 As Boolean = CC_IsCornerOnLeftSide(oSegsWinList_gSeg(iInd))
                                        Dim bWindowCoveringOrientation_Side2 As Boolean = CC_IsCornerOnRightSide(oSegsWinList_gSeg(iInd))

                                        Dim bGNotCombo As Boolean = False
                                        ' For corner and grouped units, any left or right mull
                                        ' also marks that end as covered.
                                        If oSegsWinList_gSeg(iInd).ProductConfiguration = ProductConfigurations.Grouped Or _
                                            oSegsWinList_gSeg(iInd).ProductConfiguration = ProductConfigurations.Corner Then
                                            bGNotCombo = True
                                            If oSegsWinList_gSeg(iInd).LeftMulls IsNot Nothing AndAlso oSegsWinList_gSeg(iInd).LeftMulls.Count > 0 Then
                                                bWindowCoveringOrientation_Side1 = True
                                            End If
                                            If oSegsWinList_gSeg(iInd).RightMulls IsNot Nothing AndAlso oSegsWinList_gSeg(iInd).RightMulls.Count > 0 Then
                                                bWindowCoveringOrientation_Side2 = True
                                            End If
                                        End If

                                        ' Only the first unit of the segment can set the
                                        ' left-corner values, however many units the segment
                                        ' holds.
                                        If iInd = 0 Then
                                            If bWindowCoveringOrientation_Side1 Then
                                                bSideLeftCornerCoveredByWidow = True
                                                If bGNotCombo Then
                                                    ' Grouped and corner units take their angles from
                                                    ' the parent windowset's deflection instead of the
                                                    ' unit's own mitre values.
                                                    Dim dAngleOfDeflection As Single = CommonConstants.BB_GetAngleofDeflection(oSegsWinList_gSeg(iInd).ParentWindowset, False)
                                                    ' This flag is False on this path. The
                                                    ' inverted-corner test is used only for units that
                                                    ' are neither grouped nor corner.
                                                    bCornerJamb_Side1TurnedOffExteriorDepthAdjustment = False
                                                    ' The cut angle splits what is left of the
                                                    ' deflection. A deflection of 45 gives (180 - 45) /
                                                    ' 2 = 67.5 and a bevel of 90 - 67.5 = 22.5. A
                                                    ' deflection of 90 gives 45 and 45.
                                                    dCornerJamb_Side1OriginalCutAngleInDegrees = (180 - dAngleOfDeflection) / 2
                                                    dCornerJamb_Side1OriginalUnitBevel = 90 - dCornerJamb_Side1OriginalCutAngleInDegrees
                                                    ' The extra side offset applies only when the
                                                    ' outside frames do not touch. It is computed from
                                                    ' the parent's frame depth with a part width of 0.
                                                    If Not BB_DoOutsideFramesTouch(oSegsWinList_gSeg(iInd).ParentWindowset) Then
                                                        Dim dSide1_ParentFrameWidth As Single = BB_ReturnFrameDepth(oSegsWinList_gSeg(iInd).ParentWindowset)
                                                        dMiteredAllowanceSideOffsetSide1 = GetMiteredCornerInfo_SideOffset_ByValues( _
                                                             bCornerJamb_Side1TurnedOffExteriorDepthAdjustment, _
                                                             dCornerJamb_Side1OriginalCutAngleInDegrees, 0, _
                                                             dSide1_ParentFrameWidth)
                                                    End If
                                                Else
                                                    ' For units that are neither grouped nor corner, the
                                                    ' inverted-corner test and the unit's own cut angle
                                                    ' and bevel are used directly.
                                                    bCornerJamb_Side1TurnedOffExteriorDepthAdjustment = Corner_ReturnIsInvertedCorner(oSegsWinList_gSeg(iInd).ParentWindowset)
                                                    dCornerJamb_Side1OriginalCutAngleInDegrees = GetMiteredCornerInfo_UnitCutAngle(oSegsWinList_gSeg(iInd))
                                                    dCornerJamb_Side1OriginalUnitBevel = GetMiteredCornerInfo_UnitBevel(oSegsWinList_gSeg(iInd))
                                                    ' The offset comes from the first corner mull on
                                                    ' this side. It defaults to half the mull width,
                                                    ' e.g. 0.75 for a 1.5 mull. It is replaced by the
                                                    ' corner mull width answer when the mull width is
                                                    ' positive and the answer is 0 or more.
                                                    For Each oMull As Mull In oSegsWinList_gSeg(iInd).LeftMulls
                                                        ' Only a mull whose selected option's backend name
                                                        ' contains "Corner" counts. The first such mull
                                                        ' supplies the offset and ends the search.
                                                        If oMull.SelectedMullOption IsNot Nothing AndAlso oMull.SelectedMullOption.BackendName.Contains("Corner") Then
                                                            Dim dCornerMullOffset As Single = oMull.Width / 2
                                                            If oMull.Width > 0 Then
                                                                Dim oMullQuestion As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Side 1 Corner Mull Width")
                                                                ' A missing question or a negative answer keeps the
                                                                ' half-width default. An answer of 0 does replace
                                                                ' it, so a 1.5 mull then gets an offset of 0 instead
                                                                ' of 0.75.
                                                                If oMullQuestion IsNot Nothing AndAlso oMullQuestion.CurrentFloatValue >= 0 Then
                                                                    dCornerMullOffset = oMullQuestion.CurrentFloatValue
                                                                End If
                                                            End If
                                                            dMiteredAllowanceSideOffsetSide1 = dCornerMullOffset
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        End If
                                        ' Mirrors the left-corner block for the last unit, using
                                        ' its right mulls and the "Side 2" question. A single-unit
                                        ' segment runs both blocks on the same unit.
                                        If iInd = oSegsWinList_gSeg.Count - 1 Then
                                            If bWindowCoveringOrientation_Side2 Then
                                                bSideRightCornerCoveredByWidow = True
                                                If bGNotCombo Then
                                                    Dim dAngleOfDeflection As Single = CommonConstants.BB_GetAngleofDeflection(oSegsWinList_gSeg(iInd).ParentWindowset, False)
                                                    bCornerJamb_Side2TurnedOffExteriorDepthAdjustment = False
                                                    dCornerJamb_Side2OriginalCutAngleInDegrees = (180 - dAngleOfDeflection) / 2
                                                    dCornerJamb_Side2OriginalUnitBevel = 90 - dCornerJamb_Side2OriginalCutAngleInDegrees
                                                    If Not BB_DoOutsideFramesTouch(oSegsWinList_gSeg(iInd).ParentWindowset) Then
                                                        Dim dSide2_ParentFrameWidth As Single = BB_ReturnFrameDepth(oSegsWinList_gSeg(iInd).ParentWindowset)
                                                        dMiteredAllowanceSideOffsetSide2 = GetMiteredCornerInfo_SideOffset_ByValues( _
                                                             bCornerJamb_Side2TurnedOffExteriorDepthAdjustment, _
                                                             dCornerJamb_Side2OriginalCutAngleInDegrees, 0, _
                                                             dSide2_ParentFrameWidth)
                                                    End If
                                                Else
                                                    bCornerJamb_Side2TurnedOffExteriorDepthAdjustment = Corner_ReturnIsInvertedCorner(oSegsWinList_gSeg(iInd).ParentWindowset)
                                                    dCornerJamb_Side2OriginalCutAngleInDegrees = GetMiteredCornerInfo_UnitCutAngle(oSegsWinList_gSeg(iInd))
                                                    dCornerJamb_Side2OriginalUnitBevel = GetMiteredCornerInfo_UnitBevel(oSegsWinList_gSeg(iInd))
                                                    For Each oMull As Mull In oSegsWinList_gSeg(iInd).RightMulls
                                                        If oMull.SelectedMullOption IsNot Nothing AndAlso oMull.SelectedMullOption.BackendName.Contains("Corner") Then
                                                            Dim dCornerMullOffset As Single = oMull.Width / 2
                                                            If oMull.Width > 0 Then
                                                                Dim oMullQuestion As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Side 2 Corner Mull Width")
                                                                If oMullQuestion IsNot Nothing AndAlso oMullQuestion.CurrentFloatValue >= 0 Then
                                                                    dCornerMullOffset = oMullQuestion.CurrentFloatValue
                                                                End If
                                                            End If
                                                            dMiteredAllowanceSideOffsetSide2 = dCornerMullOffset
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        End If
                                    Next
                            End Select

                            Dim dMiteredAllowanceSideOffsetSide1_current As Single = 0
                            Dim dMiteredAllowanceSideOffsetSide2_current As Single = 0
                            Dim dMiteredAllowanceBevelSide1_current As Single = 0
                            Dim dMiteredAllowanceBevelSide2_current As Single = 0
                            ' Only head and sill parts carry corner bevels. On the sill, the
                            ' left and right corner values go to the opposite part sides from
                            ' the head.
                            If strOrientation = "Head" Then
                                If bSideLeftCornerCoveredByWidow Then
                                    ' The cut angle is stored in the side-offset variable here.
                                    ' The mitre offset found above is added separately when each
                                    ' part is built.
                                    dMiteredAllowanceSideOffsetSide1_current = dCornerJamb_Side1OriginalCutAngleInDegrees
                                    dMiteredAllowanceBevelSide1_current = dCornerJamb_Side1OriginalUnitBevel
                                End If
                                If bSideRightCornerCoveredByWidow Then
                                    dMiteredAllowanceSideOffsetSide2_current = dCornerJamb_Side2OriginalCutAngleInDegrees
                                    dMiteredAllowanceBevelSide2_current = dCornerJamb_Side2OriginalUnitBevel
                                End If
                            ElseIf strOrientation = "Sill" Then
                                If bSideLeftCornerCoveredByWidow Then
                                    dMiteredAllowanceSideOffsetSide2_current = dCornerJamb_Side1OriginalCutAngleInDegrees
                                    dMiteredAllowanceBevelSide2_current = dCornerJamb_Side1OriginalUnitBevel
                                End If
                                If bSideRightCornerCoveredByWidow Then
                                    dMiteredAllowanceSideOffsetSide1_current = dCornerJamb_Side2OriginalCutAngleInDegrees
                                    dMiteredAllowanceBevelSide1_current = dCornerJamb_Side2OriginalUnitBevel
                                End If
                            End If

                            'count the sides that this side connects to
                            Dim iConnectedSideCount As Integer = 0
                            ' Counts the sides this segment joins in a multi-unit group, and
                            ' each one adds 12 to the part length below. A head also counts a
                            ' neighbouring head. A head between a right side and a left side
                            ' counts 2 and grows by 24.
                            If SMG.WIDs.Count > 1 Then
                                Select Case strOrientation
                                    ' The pairs tested fit a cycle of sill, right side, head and
                                    ' left side around the outline. A neighbour in any other
                                    ' orientation adds nothing.
                                    Case "Sill"
                                        If strPrevOrientation = "LeftSide" Then
                                            iConnectedSideCount += 1
                                        End If
                                        If strNextOrientation = "RightSide" Then
                                            iConnectedSideCount += 1
                                        End If
                                    Case "LeftSide"
                                        If strPrevOrientation = "Head" Then
                                            iConnectedSideCount += 1
                                        End If
                                        If strNextOrientation = "Sill" Then
                                            iConnectedSideCount += 1
                                        End If
                                    Case "Head"
                                        If strPrevOrientation = "RightSide" Then
                                            iConnectedSideCount += 1
                                        End If
                                        If strNextOrientation = "LeftSide" Then
                                            iConnectedSideCount += 1
                                        End If
                                        If strPrevOrientation = "Head" Then
                                            iConnectedSideCount += 1
                                        End If
                                        If strNextOrientation = "Head" Then
                                            iConnectedSideCount += 1
                                        End If
                                    Case "RightSide"
                                        If strPrevOrientation = "Sill" Then
                                            iConnectedSideCount += 1
                                        End If
                                        If strNextOrientation = "Head" Then
                                            iConnectedSideCount += 1
                                        End If
                                End Select
                            End If

                            ' Counts are taken over this segment's units only. The drop rules that
                            ' follow compare them with the segment's unit count.
                            Dim iExteriorDoor_gSeg As Integer = 0
                            Dim iFloorSillWindow_gSeg As Integer = 0
                            Dim iSlidingDoor_gSeg As Integer = 0
                            Dim iPivotDoor_gSeg As Integer = 0
                            Dim iFrameAllocatedUnit_gSeg As Integer = 0
                            Dim iFoldingDoorOrWindow_gSeg As Integer = 0
                            Dim iMultiSlide_gSeg As Integer = 0
                            Dim bHasMulledSide_gSeg As Boolean = False
                            ' A unit can add to several counters at once. For example, a door that
                            ' is also a pivot door counts twice.
                            For Each oSegWindow As AWindow In oSegsWinList_gSeg
                                Dim bIsExteriorDoor As Boolean = CC_IsExteriorDoor(oSegWindow)
                                Dim bIsSwingingDoorTransom As Boolean = CC_IsSwingingDoorTransom(oSegWindow)
                                Dim bIsWoodSlidingDoor As Boolean = CC_IsSlidingDoor(oSegWindow)
                                Dim bIsWoodPivotDoor As Boolean = CC_IsPivotDoor(oSegWindow)
                                Dim strT_Model As String = _
                                    GetQuestionCurrentBackEndValue(oSegWindow, _
                                                                   "Unit", _
                                                                   "Model", True)
                                Dim strT_FrameStyle As String = _
                                    GetQuestionCurrentBackEndValue(oSegWindow, _
                                                                   "Unit", _
                                                                   "Frame Style", True)
                                Dim bIsWindowWithFloorSill As Boolean = CC_IsWindowWithFloorSill(oSegWindow)
                                Dim bIsFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(oSegWindow)
                                Dim bIsMultiSlider As Boolean = CC_IsMultiSlide(oSegWindow)
                                If WoodAddExtensionJambParts_IsUnitWithFrameAllocatedJambs(oSegWindow) Then
                                    iFrameAllocatedUnit_gSeg += 1
                                End If
                                If bIsExteriorDoor Then
                                    iExteriorDoor_gSeg += 1
                                End If
                                If bIsWindowWithFloorSill Then
                                    iFloorSillWindow_gSeg += 1
                                End If
                                If bIsWoodSlidingDoor Then
                                    iSlidingDoor_gSeg += 1
                                End If
                                If bIsWoodPivotDoor Then
                                    iPivotDoor_gSeg += 1
                                End If
                                If bIsFoldingDoorOrWindow Then
                                    iFoldingDoorOrWindow_gSeg += 1
                                End If
                                If bIsMultiSlider Then
                                    iMultiSlide_gSeg += 1
                                End If

                                ' Any mull of a type other than None on this side marks the
                                ' side as mulled. That keeps the sill extension jamb when
                                ' stool prep is "Yes".
                                Dim hash_CasingsForMullsPerUnitSides As New MullList
                                Select Case strOrientation
                                    Case "Sill"
                                        hash_CasingsForMullsPerUnitSides.AddRange(oSegWindow.BottomMulls)
                                    Case "LeftSide"
                                        hash_CasingsForMullsPerUnitSides.AddRange(oSegWindow.LeftMulls)
                                    Case "Head"
                                        hash_CasingsForMullsPerUnitSides.AddRange(oSegWindow.TopMulls)
                                    Case "RightSide"
                                        hash_CasingsForMullsPerUnitSides.AddRange(oSegWindow.RightMulls)
                                End Select
                                For Each tempMull As Mull In hash_CasingsForMullsPerUnitSides
                                    If tempMull.MullType <> MullTypes.None Then
                                        bHasMulledSide_gSeg = True
                                    End If
                                Next
                            Next

                            ' The checks below only ever turn the part off; no later check
                            ' turns it back on.
                            Dim bAddPartPerSide As Boolean = True
                            ' An empty segment has no unit to take settings from, so it gets no
                            ' part.
                            If oSegsWinList_gSeg.Count = 0 Then
                                bAddPartPerSide = False
                            End If
                            ' No part when every unit on the segment has frame-allocated
                            ' jambs.
                            If oSegsWinList_gSeg.Count > 0 AndAlso oSegsWinList_gSeg.Count = iFrameAllocatedUnit_gSeg Then
                                bAddPartPerSide = False
                            End If
                            ' Inner parts of that series are dropped where they lie on the
                            ' side's outer edge, when the side has a perimeter part.
                            If bListContainsVistaLuxe And Not bContainsVistaLuxeComplementaryProduct And bHasPerimeterSidePart And _
                                Not oClsInfoWindowList.strWListName = "Perimeter" AndAlso oSideSegs IsNot Nothing Then
                                For iSideSeg As Integer = 0 To oSideSegs.Length - 1
                                    If DoLineSegmentsOverlap(oGSeg, oSideSegs(iSideSeg)) Then
                                        bAddPartPerSide = False
                                    End If
                                Next
                            End If
                            ' Inner entries with sliding doors get no part once a perimeter
                            ' part exists, unless the group-wide series flag tested first is
                            ' set.
                            If Not bContainsVivante And _
                                (bContainsSlidingDoor And bHasPerimeterSidePart And Not oClsInfoWindowList.strWListName = "Perimeter") Then
                                bAddPartPerSide = False
                            End If
                            ' Like the sliding-door rule, except that either group-wide series
                            ' flag keeps the part.
                            If Not (bContainsVivante Or bContainsVistaLuxe) And _
                                (bContainsExteriorDoor And bHasPerimeterSidePart And Not oClsInfoWindowList.strWListName = "Perimeter") Then
                                bAddPartPerSide = False
                            End If
                            ' A sill whose units are all doors, floor-sill windows, folding,
                            ' multi-slide or pivot units gets no part. Each unit is counted
                            ' once for every category it matches.
                            If oSegsWinList_gSeg.Count > 0 AndAlso strOrientation = "Sill" AndAlso _
                                oSegsWinList_gSeg.Count = iExteriorDoor_gSeg + iFloorSillWindow_gSeg + iSlidingDoor_gSeg + _
                                iFoldingDoorOrWindow_gSeg + iMultiSlide_gSeg + iPivotDoor_gSeg Then
                                bAddPartPerSide = False
                            End If
                            ' The pocket flags come from the entry's units, while the multi-slider
                            ' count is per segment. "Pocket on Both Sides" drops both side parts.
                            If iMultiSlide_gSeg > 0 And ((strOrientation = "LeftSide" And bContainsExtLeftPocketDoorWindow) Or _
                                (strOrientation = "RightSide" And bContainsExtRightPocketDoorWindow)) Then
                                bAddPartPerSide = False
                            End If
                            ' Unlike bAddPartPerSide, this removes only the extension jamb. The
                            ' adapter for the same segment is still made.
                            Dim bSkipExtensionJamb As Boolean = False
                            ' Stool prep drops only the sill extension jamb, and only when no
                            ' unit has a mull on that side. The adapter is still made.
                            If strOrientation = "Sill" And strJInt_StoolPrep = "Yes" And Not bHasMulledSide_gSeg Then
                                bSkipExtensionJamb = True
                            End If
                            ' With several side lists, left and right sides already covered by
                            ' a corner, or by a mull on grouped or corner units, get no part.
                            ' Head and sill parts of grouped or corner units are also dropped
                            ' unless head and seat board is "Walk Out".
                            If oWindowListsPerSide.Count > 1 Then
                                Select Case strOrientation
                                    Case "LeftSide"
                                        ' One unit on the segment with a left corner, or a grouped
                                        ' or corner unit with a left mull, is enough to drop the
                                        ' left side part.
                                        For Each oSideWindow As AWindow In oSegsWinList_gSeg
                                            If CC_IsCornerOnLeftSide(oSideWindow) Then
                                                bAddPartPerSide = False
                                            End If
                                            If (oSideWindow.ProductConfiguration = ProductConfigurations.Grouped Or _
                                                oSideWindow.ProductConfiguration = ProductConfigurations.Corner) AndAlso _
                                                oSideWindow.LeftMulls IsNot Nothing AndAlso oSideWindow.LeftMulls.Count > 0 Then
                                                bAddPartPerSide = False
                                            End If
                                        Next
                                    Case "RightSide"
                                        For Each oSideWindow As AWindow In oSegsWinList_gSeg
                                            If CC_IsCornerOnRightSide(oSideWindow) Then
                                                bAddPartPerSide = False
                                            End If
                                            If (oSideWindow.ProductConfiguration = ProductConfigurations.Grouped Or _
                                                oSideWindow.ProductConfiguration = ProductConfigurations.Corner) AndAlso _
                                                oSideWindow.RightMulls IsNot Nothing AndAlso oSideWindow.RightMulls.Count > 0 Then
                                                bAddPartPerSide = False
                                            End If
                                        Next
                                    Case "Head", "Sill"
                                        ' One grouped or corner unit on the segment is enough to
                                        ' drop the head or sill part, unless head and seat board
                                        ' is "Walk Out".
                                        For Each oSideWindow As AWindow In oSegsWinList_gSeg
                                            If (oSideWindow.ProductConfiguration = ProductConfigurations.Grouped Or _
                                                oSideWindow.ProductConfiguration = ProductConfigurations.Corner) And _
                                                Not strWrap_HeadAndSeatBoard = "Walk Out" Then
                                                bAddPartPerSide = False
                                            End If
                                        Next
                                        ' A single unit whose neighbouring segments turn the
                                        ' same corner at both ends also gets no head or sill
                                        ' part.
                                        If oSegsWinList_gSeg.Count = 1 Then
                                            Dim oOnlyWindow As AWindow = oSegsWinList_gSeg(0)
                                            If CC_IsCornerOnLeftSide(oOnlyWindow) AndAlso _
                                                (strPrevOrientation = "LeftSide" And strNextOrientation = "LeftSide") AndAlso _
                                                oSegsWinList_PrevGSeg.Count > 0 AndAlso _
                                                CC_IsCornerOnLeftSide(oSegsWinList_PrevGSeg(oSegsWinList_PrevGSeg.Count - 1)) AndAlso _
                                                oSegsWinList_NextGSeg.Count > 0 AndAlso _
                                                CC_IsCornerOnLeftSide(oSegsWinList_NextGSeg(0)) Then
                                                bAddPartPerSide = False
                                            End If
                                            If CC_IsCornerOnRightSide(oOnlyWindow) AndAlso _
                                                (strPrevOrientation = "RightSide" And strNextOrientation = "RightSide") AndAlso _
                                                oSegsWinList_PrevGSeg.Count > 0 AndAlso _
                                                CC_IsCornerOnRightSide(oSegsWinList_PrevGSeg(0)) AndAlso _
                                                oSegsWinList_NextGSeg.Count > 0 AndAlso _
                                                CC_IsCornerOnRightSide(oSegsWinList_NextGSeg(oSegsWinList_NextGSeg.Count - 1)) Then
                                                bAddPartPerSide = False
                                            End If
                                        End If
                                End Select
                            End If

                            ' Passed to the create calls of both the adapter and the jamb of this
                            ' segment. Barbs and fillers do not use it.
                            Dim dPartLengthAdjustment As Single = 0
                            ' Each joint between units of those series adds 1/32. Three units
                            ' give 2 x 0.03125 = 0.0625, before 12 is added per connected
                            ' side.
                            If oSegsWinList_gSeg.Count > 1 Then
                                If bListContainsVistaLuxe And Not bContainsComplementaryProduct Then
                                    dPartLengthAdjustment += 0.03125 * (oSegsWinList_gSeg.Count - 1)
                                ElseIf bListContainsVivante Then
                                    dPartLengthAdjustment += 0.03125 * (oSegsWinList_gSeg.Count - 1)
                                End If
                            End If
                            If iConnectedSideCount > 0 Then
                                ' For example, three units of that series with one connected side
                                ' give 0.0625 + 12 = 12.0625.
                                dPartLengthAdjustment += 12 * iConnectedSideCount
                            End If
                            ' Joined in segment order. The radius routing below looks up only
                            ' the first name.
                            Dim strPartUnitsName As String = ""
                            For Each oSegWindow As AWindow In oSegsWinList_gSeg
                                If strPartUnitsName <> "" Then
                                    strPartUnitsName &= ", "
                                End If
                                strPartUnitsName &= oSegWindow.VisualIndicator
                            Next

                            Dim bHasAdjacentMullWithinSide As Boolean = False
                            If oSegsWinList_gSeg.Count > 1 Then
                                Select Case strOrientation
                                    Case "Head", "Sill"
                                        For Each oSideWindow As AWindow In oSegsWinList_gSeg
                                            For Each oMull As Mull In oSideWindow.RightMulls
                                                If oMull.MullType = MullTypes.Adjacent Then
                                                    If oMull.SelectedMullOption Is Nothing OrElse Not oMull.SelectedMullOption.BackendName.Contains("Corner") Then
                                                        For Each oAdjacentWindow As AWindow In oMull.RightWindows
                                                            If oSegsWinList_gSeg.Contains(oAdjacentWindow) Then
                                                                bHasAdjacentMullWithinSide = True
                                                                Exit For
                                                            End If
                                                        Next
                                                    End If
                                                End If
                                                If bHasAdjacentMullWithinSide Then
                                                    Exit For
                                                End If
                                            Next
                                            If bHasAdjacentMullWithinSide Then
                                                Exit For
                                            End If
                                        Next
                                    Case "LeftSide", "RightSide"
                                        For Each oSideWindow As AWindow In oSegsWinList_gSeg
                                            For Each oMull As Mull In oSideWindow.TopMulls
                                                If oMull.MullType = MullTypes.Adjacent Then
                                                    If oMull.SelectedMullOption Is Nothing OrElse Not oMull.SelectedMullOption.BackendName.Contains("Corner") Then
                                                        For Each oAdjacentWindow As AWindow In oMull.TopWindows
                                                            If oSegsWinList_gSeg.Contains(oAdjacentWindow) Then
                                                                bHasAdjacentMullWithinSide = True
                                                                Exit For
                                                            End If
                                                        Next
                                                    End If
                                                End If
                                                If bHasAdjacentMullWithinSide Then
                                                    Exit For
                                                End If
                                            Next
                                            If bHasAdjacentMullWithinSide Then
                                                Exit For
                                            End If
                                        Next
                                End Select
                            End If

                            If bAddPartPerSide Then
                                ' A bevel is taken only where the corner blocks produced a
                                ' non-zero value. If both bevels are 0, no bevel instructions are
                                ' added for either part.
                                Dim dBevelSide1 As Single = 0
                                Dim dBevelSide2 As Single = 0
                                If dMiteredAllowanceBevelSide1_current <> 0 Then
                                    dBevelSide1 = dMiteredAllowanceBevelSide1_current
                                End If
                                If dMiteredAllowanceBevelSide2_current <> 0 Then
                                    dBevelSide2 = dMiteredAllowanceBevelSide2_current
                                End If
                                ' Stays False unless the kerf test below finds an overlap. It is
                                ' passed to every settings call for this segment, including the
                                ' neighbour calls.
                                Dim bAdjExistInSMG_InDiffGroup As Boolean = False
                                ' The kerf overlap check runs only when the exterior depth was
                                ' left unchanged and kerf jambs is "Yes". It flags segments
                                ' that lie on the whole group's outline.
                                If bXJBDepthUnchanged AndAlso strWrap_KerfJambs = "Yes" AndAlso oSegs IsNot Nothing Then
                                    For iSMGSeg As Integer = 0 To oSegs.Length - 1
                                        If DoLineSegmentsOverlap(oGSeg, oSegs(iSMGSeg)) Then
                                            bAdjExistInSMG_InDiffGroup = True
                                            Exit For
                                        End If
                                    Next
                                End If
                                ' Filled by the settings call. The fields read here are the
                                ' profile, widths, offsets, the kerf and frame flags, and the end
                                ' settings. An empty profile means that kind of part is not made.
                                Dim clsExtJambSettings As New clsExtensionJambAndAdapterSettings
                                Dim clsAdapterSettings As New clsExtensionJambAndAdapterSettings
                                ' Settings come from the segment's first unit, and only this
                                ' call collects fillers into the shared list. With more units,
                                ' the far end takes the last unit's values: the right side for
                                ' heads and sills, the head values for left and right sides.
                                If oSegsWinList_gSeg.Count > 0 Then
                                    WoodAddExtensionJambParts_GetXJBAndAdapterSettings(SMG, clsMilenixAdvWrapHelper, oClsInfoWindowList, oSegsWinList_gSeg(0), _
                                                                                       oGSeg, oSegsWinList_gSeg, bHasPerimeterSidePart, bHaveAdapter_DeepSet, _
                                                                                       dXJBWidth, dXJBBaseJambDepth, dXJBExtDepth, dXJBTolerance, _
                                                                                       bAdjExistInSMG_InDiffGroup, clsExtJambSettings, clsAdapterSettings, _
                                                                                       oClsInfoFillerList)
                                End If
                                If oSegsWinList_gSeg.Count > 1 Then
                                    ' Fillers found by this call are not collected. Only the
                                    ' far-end values of its CompSettings are copied.
                                    Dim clsExtJambSettingsLast As New clsExtensionJambAndAdapterSettings
                                    Dim clsAdapterSettingsLast As New clsExtensionJambAndAdapterSettings
                                    Dim oFillersLast As List(Of clsMilenixWoodXJBInfoFillers) = Nothing
                                    WoodAddExtensionJambParts_GetXJBAndAdapterSettings(SMG, clsMilenixAdvWrapHelper, oClsInfoWindowList, _
                                                                                       oSegsWinList_gSeg(oSegsWinList_gSeg.Count - 1), _
                                                                                       oGSeg, oSegsWinList_gSeg, bHasPerimeterSidePart, bHaveAdapter_DeepSet, _
                                                                                       dXJBWidth, dXJBBaseJambDepth, dXJBExtDepth, dXJBTolerance, _
                                                                                       bAdjExistInSMG_InDiffGroup, clsExtJambSettingsLast, clsAdapterSettingsLast, _
                                                                                       oFillersLast)
                                    Select Case strOrientation
                                        Case "Head", "Sill"
                                            ' For a head or sill, only the right-hand end takes
                                            ' the last unit's values. The left end keeps the first
                                            ' unit's.
                                            clsExtJambSettings.CompSettings.RightSideO = clsExtJambSettingsLast.CompSettings.RightSideO
                                            clsExtJambSettings.CompSettings.RightSideT = clsExtJambSettingsLast.CompSettings.RightSideT
                                            clsAdapterSettings.CompSettings.RightSideO = clsAdapterSettingsLast.CompSettings.RightSideO
                                            clsAdapterSettings.CompSettings.RightSideT = clsAdapterSettingsLast.CompSettings.RightSideT
                                        Case "LeftSide", "RightSide"
                                            ' For side segments, the head end takes the last
                                            ' unit's values, including the radius and trapezoid
                                            ' end settings.
                                            clsExtJambSettings.CompSettings.HeadO = clsExtJambSettingsLast.CompSettings.HeadO
                                            clsExtJambSettings.CompSettings.HeadT = clsExtJambSettingsLast.CompSettings.HeadT
                                            clsExtJambSettings.CompSettings.RectHead = clsExtJambSettingsLast.CompSettings.RectHead
                                            clsExtJambSettings.CompSettings.RadQEyeTSide = clsExtJambSettingsLast.CompSettings.RadQEyeTSide
                                            clsExtJambSettings.CompSettings.RadExtEyeSide = clsExtJambSettingsLast.CompSettings.RadExtEyeSide
                                            clsExtJambSettings.CompSettings.PolyTrapTSide = clsExtJambSettingsLast.CompSettings.PolyTrapTSide
                                            clsAdapterSettings.CompSettings.HeadO = clsAdapterSettingsLast.CompSettings.HeadO
                                            clsAdapterSettings.CompSettings.HeadT = clsAdapterSettingsLast.CompSettings.HeadT
                                            clsAdapterSettings.CompSettings.RectHead = clsAdapterSettingsLast.CompSettings.RectHead
                                            clsAdapterSettings.CompSettings.RadQEyeTSide = clsAdapterSettingsLast.CompSettings.RadQEyeTSide
                                            clsAdapterSettings.CompSettings.RadExtEyeSide = clsAdapterSettingsLast.CompSettings.RadExtEyeSide
                                            clsAdapterSettings.CompSettings.PolyTrapTSide = clsAdapterSettingsLast.CompSettings.PolyTrapTSide
                                    End Select
                                End If
                                ' At a corner, the joining end takes the neighbouring
                                ' segment's settings so both parts are cut to match. The
                                ' previous segment supplies its last clockwise unit.
                                If oClsInfoWindowList.oWList.Count > 0 AndAlso strPrevOrientation <> strOrientation AndAlso _
                                    oSegsWinList_PrevGSeg.Count > 0 AndAlso oSegsWinListCW_PrevGSeg.Count > 0 Then
                                    ' The previous segment's settings are computed with its own
                                    ' segment and unit list, but with this entry's width, depths
                                    ' and tolerance.
                                    Dim clsExtJambSettingsPrev As New clsExtensionJambAndAdapterSettings
                                    Dim clsAdapterSettingsPrev As New clsExtensionJambAndAdapterSettings
                                    Dim oFillersPrev As List(Of clsMilenixWoodXJBInfoFillers) = Nothing
                                    WoodAddExtensionJambParts_GetXJBAndAdapterSettings(SMG, clsMilenixAdvWrapHelper, oClsInfoWindowList, _
                                                                                       oSegsWinListCW_PrevGSeg(oSegsWinListCW_PrevGSeg.Count - 1), _
                                                                                       oPrevGSeg, oSegsWinList_PrevGSeg, bHasPerimeterSidePart, bHaveAdapter_DeepSet, _
                                                                                       dXJBWidth, dXJBBaseJambDepth, dXJBExtDepth, dXJBTolerance, _
                                                                                       bAdjExistInSMG_InDiffGroup, clsExtJambSettingsPrev, clsAdapterSettingsPrev, _
                                                                                       oFillersPrev)
                                    ' Only the fields for the previous segment's orientation are
                                    ' copied. A sill neighbour, for example, updates only SillT
                                    ' and SillO.
                                    Select Case strPrevOrientation
                                        Case "Sill"
                                            clsExtJambSettings.CompSettings.SillT = clsExtJambSettingsPrev.CompSettings.SillT
                                            clsExtJambSettings.CompSettings.SillO = clsExtJambSettingsPrev.CompSettings.SillO
                                            clsAdapterSettings.CompSettings.SillT = clsAdapterSettingsPrev.CompSettings.SillT
                                            clsAdapterSettings.CompSettings.SillO = clsAdapterSettingsPrev.CompSettings.SillO
                                        Case "LeftSide"
                                            clsExtJambSettings.CompSettings.LeftSideT = clsExtJambSettingsPrev.CompSettings.LeftSideT
                                            clsExtJambSettings.CompSettings.LeftSideO = clsExtJambSettingsPrev.CompSettings.LeftSideO
                                            clsAdapterSettings.CompSettings.LeftSideT = clsAdapterSettingsPrev.CompSettings.LeftSideT
                                            clsAdapterSettings.CompSettings.LeftSideO = clsAdapterSettingsPrev.CompSettings.LeftSideO
                                        Case "Head"
                                            clsExtJambSettings.CompSettings.HeadT = clsExtJambSettingsPrev.CompSettings.HeadT
                                            clsExtJambSettings.CompSettings.HeadO = clsExtJambSettingsPrev.CompSettings.HeadO
                                            clsAdapterSettings.CompSettings.HeadT = clsAdapterSettingsPrev.CompSettings.HeadT
                                            clsAdapterSettings.CompSettings.HeadO = clsAdapterSettingsPrev.CompSettings.HeadO
                                        Case "RightSide"
                                            clsExtJambSettings.CompSettings.RightSideT = clsExtJambSettingsPrev.CompSettings.RightSideT
                                            clsExtJambSettings.CompSettings.RightSideO = clsExtJambSettingsPrev.CompSettings.RightSideO
                                            clsAdapterSettings.CompSettings.RightSideT = clsAdapterSettingsPrev.CompSettings.RightSideT
                                            clsAdapterSettings.CompSettings.RightSideO = clsAdapterSettingsPrev.CompSettings.RightSideO
                                    End Select
                                End If
                                ' The next segment supplies its first clockwise unit, and its
                                ' settings overwrite the end that joins it.
                                If oClsInfoWindowList.oWList.Count > 0 AndAlso strNextOrientation <> strOrientation AndAlso _
                                    oSegsWinList_NextGSeg.Count > 0 AndAlso oSegsWinListCW_NextGSeg.Count > 0 Then
                                    ' Runs after the previous-segment copy, so when both
                                    ' neighbours share an orientation, the next segment's values
                                    ' are the ones kept.
                                    Dim clsExtJambSettingsNext As New clsExtensionJambAndAdapterSettings
                                    Dim clsAdapterSettingsNext As New clsExtensionJambAndAdapterSettings
                                    Dim oFillersNext As List(Of clsMilenixWoodXJBInfoFillers) = Nothing
                                    WoodAddExtensionJambParts_GetXJBAndAdapterSettings(SMG, clsMilenixAdvWrapHelper, oClsInfoWindowList, _
                                                                                       oSegsWinListCW_NextGSeg(0), _
                                                                                       oNextGSeg, oSegsWinList_NextGSeg, bHasPerimeterSidePart, bHaveAdapter_DeepSet, _
                                                                                       dXJBWidth, dXJBBaseJambDepth, dXJBExtDepth, dXJBTolerance, _
                                                                                       bAdjExistInSMG_InDiffGroup, clsExtJambSettingsNext, clsAdapterSettingsNext, _
                                                                                       oFillersNext)
                                    Select Case strNextOrientation
                                        Case "Sill"
                                            clsExtJambSettings.CompSettings.SillT = clsExtJambSettingsNext.CompSettings.SillT
                                            clsExtJambSettings.CompSettings.SillO = clsExtJambSettingsNext.CompSettings.SillO
                                            clsAdapterSettings.CompSettings.SillT = clsAdapterSettingsNext.CompSettings.SillT
                                            clsAdapterSettings.CompSettings.SillO = clsAdapterSettingsNext.CompSettings.SillO
                                        Case "LeftSide"
                                            clsExtJambSettings.CompSettings.LeftSideT = clsExtJambSettingsNext.CompSettings.LeftSideT
                                            clsExtJambSettings.CompSettings.LeftSideO = clsExtJambSettingsNext.CompSettings.LeftSideO
                                            clsAdapterSettings.CompSettings.LeftSideT = clsAdapterSettingsNext.CompSettings.LeftSideT
                                            clsAdapterSettings.CompSettings.LeftSideO = clsAdapterSettingsNext.CompSettings.LeftSideO
                                        Case "Head"
                                            clsExtJambSettings.CompSettings.HeadT = clsExtJambSettingsNext.CompSettings.HeadT
                                            clsExtJambSettings.CompSettings.HeadO = clsExtJambSettingsNext.CompSettings.HeadO
                                            clsAdapterSettings.CompSettings.HeadT = clsAdapterSettingsNext.CompSettings.HeadT
                                            clsAdapterSettings.CompSettings.HeadO = clsAdapterSettingsNext.CompSettings.HeadO
                                        Case "RightSide"
                                            clsExtJambSettings.CompSettings.RightSideT = clsExtJambSettingsNext.CompSettings.RightSideT
                                            clsExtJambSettings.CompSettings.RightSideO = clsExtJambSettingsNext.CompSettings.RightSideO
                                            clsAdapterSettings.CompSettings.RightSideT = clsAdapterSettingsNext.CompSettings.RightSideT
                                            clsAdapterSettings.CompSettings.RightSideO = clsAdapterSettingsNext.CompSettings.RightSideO
                                    End Select
                                End If

                                'adapter part
                                If bCreateBasicTrimAdapterPart AndAlso clsAdapterSettings.Profile <> "" Then
                                    ' Corner and grouped units that are not set to "Walk Out"
                                    ' make the adapter with the extension jamb part type.
                                    Dim strAdapterPartType As String = "Transom Adapter"
                                    If (common.Windows(0).ProductConfiguration = ProductConfigurations.Corner Or _
                                        common.Windows(0).ProductConfiguration = ProductConfigurations.Grouped) And _
                                        Not strWrap_HeadAndSeatBoard = "Walk Out" Then
                                        strAdapterPartType = "Extension Jamb"
                                    End If
                                    ' From here on oGSettings holds this adapter's settings, and
                                    ' the corner edits below change them before the create call.
                                    oGSettings = clsAdapterSettings.CompSettings
                                    If bSideLeftCornerCoveredByWidow Then
                                        Dim dSideOffset As Single = dMiteredAllowanceSideOffsetSide1 + _
                                            GetMiteredCornerInfo_SideOffset_ByValues(bCornerJamb_Side1TurnedOffExteriorDepthAdjustment, _
                                                                                     dCornerJamb_Side1OriginalCutAngleInDegrees, _
                                                                                     clsAdapterSettings.PartWidth, _
                                                                                     clsAdapterSettings.ExteriorDepthOffset)
                                        ' On a covered corner the T value is zeroed. The O
                                        ' value takes the whole mitre offset: the corner
                                        ' offset found above plus the offset for this part's
                                        ' width and exterior depth offset.
                                        oGSettings.LeftSideT = 0
                                        ' For example, a corner offset of 0.75 plus a width-based
                                        ' offset of 0.5 gives LeftSideO of 1.25 with LeftSideT of
                                        ' 0.
                                        oGSettings.LeftSideO = dSideOffset - oGSettings.LeftSideT
                                    End If
                                    If bSideRightCornerCoveredByWidow Then
                                        Dim dSideOffset As Single = dMiteredAllowanceSideOffsetSide2 + _
                                            GetMiteredCornerInfo_SideOffset_ByValues(bCornerJamb_Side2TurnedOffExteriorDepthAdjustment, _
                                                                                     dCornerJamb_Side2OriginalCutAngleInDegrees, _
                                                                                     clsAdapterSettings.PartWidth, _
                                                                                     clsAdapterSettings.ExteriorDepthOffset)
                                        oGSettings.RightSideT = 0
                                        oGSettings.RightSideO = dSideOffset - oGSettings.RightSideT
                                    End If
                                    ' Bevel instructions are added only when a corner bevel
                                    ' applies. Corner and grouped heads and sills get their
                                    ' own length-rounding group.
                                    If Not (dBevelSide1 = 0 And dBevelSide2 = 0) Then
                                        ' The bevel instructions go into the shared list together
                                        ' with a rounding group chosen from the first unit's
                                        ' configuration and this orientation.
                                        oMInstList.AddRange(AddBevelAndEdgeAngleInstructions(dBevelSide1, dBevelSide2))
                                        If (common.Windows(0).ProductConfiguration = ProductConfigurations.Grouped Or _
                                            common.Windows(0).ProductConfiguration = ProductConfigurations.Corner) And _
                                            (strOrientation = "Head" Or strOrientation = "Sill") Then
                                            oMInstList.Add(New MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", "Bow/Bay Head/Sill Casing/Xjmb"))
                                        Else
                                            oMInstList.Add(New MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", "Bevels As Angles"))
                                        End If
                                    End If
                                    If strCmbndGeoBomGrpName <> "" Then
                                        ' Tags the part with the combined group name the info call
                                        ' found for this segment.
                                        oMInstList.Add(New MultilevelBomInstruction("GeoBomSegJoinCWIndex", strCmbndGeoBomGrpName))
                                    End If
                                    ' The adapter gets a Part Width only when it is positive,
                                    ' while the extension jamb always gets one.
                                    If clsAdapterSettings.PartWidth > 0 Then
                                        oMInstList.Add(New MultilevelBomInstruction("Part Width", CStr(clsAdapterSettings.PartWidth)))
                                    End If
                                    ' Names the segment's units. The radius routing below reads
                                    ' the first name back from this instruction to find the unit.
                                    oMInstList.Add(New MultilevelBomInstruction("Part For Units", strPartUnitsName))
                                    oMInstList.Add(New MultilevelBomInstruction("Color", strColor))
                                    oMInstList.Add(New MultilevelBomInstruction("Species", strSpecies))
                                    ' Added only when the settings ask for a kerf. No "No" value
                                    ' is ever written.
                                    If clsAdapterSettings.AddKerf Then
                                        oMInstList.Add(New MultilevelBomInstruction("Apply Drywall Return Kerf", "Yes"))
                                    End If
                                    ' Built before the face width is checked, so the width prefix
                                    ' is added separately, and only when the face width is
                                    ' positive.
                                    Dim strAdapterDescription As String = BOM_CreatePartDescription(strAdapterPartType, strSpecies, "", strOrientation, False)
                                    If clsAdapterSettings.FaceWidth > 0 Then
                                        oMInstList.Add(New MultilevelBomInstruction("Face Width", CStr(clsAdapterSettings.FaceWidth)))
                                        ' The description shows the face width rounded to the
                                        ' nearest 1/64 (0.015625): 2.04 becomes 131/64 =
                                        ' 2.046875.
                                        Dim strFaceWidth As String = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(clsAdapterSettings.FaceWidth, 0.015625, GeneralMath.RoundDirection.Nearest)) & """"
                                        strAdapterDescription = strFaceWidth & " " & strAdapterDescription
                                    End If
                                    If clsAdapterSettings.AddToFrame Then
                                        ' Tags the adapter for the frame of the segment's first
                                        ' unit. It is moved there after all sides are processed.
                                        oMInstList.Add(New MultilevelBomInstruction("BOM_AddToFrame", oSegsWinList_gSeg(0).ID.ToString))
                                    End If
                                    ' Creates the adapter in this entry's assembly with the
                                    ' segment's length adjustment, the edited settings and the
                                    ' shared instruction list.
                                    CreatePartGeoBOM_CreatePart(strAdapterDescription, clsAdapterSettings.Profile, "Wood Part", strAdapterPartType, _
                                                                dPartLengthAdjustment, oGSettings, common.Windows(0), oAsmblyBOM, oGSegs, oGSeg, oMInstList)
                                End If

                                'extension jamb part
                                If bCreateBasicExtensionJambPart AndAlso clsExtJambSettings.Profile <> "" AndAlso Not bSkipExtensionJamb Then
                                    Dim strJambPartType As String = "Extension Jamb"
                                    ' Puts the jamb's settings into oGSettings in place of the
                                    ' adapter's, before the same corner edits.
                                    oGSettings = clsExtJambSettings.CompSettings
                                    If bSideLeftCornerCoveredByWidow Then
                                        Dim dSideOffset As Single = dMiteredAllowanceSideOffsetSide1 + _
                                            GetMiteredCornerInfo_SideOffset_ByValues(bCornerJamb_Side1TurnedOffExteriorDepthAdjustment, _
                                                                                     dCornerJamb_Side1OriginalCutAngleInDegrees, _
                                                                                     clsExtJambSettings.PartWidth, _
                                                                                     clsExtJambSettings.ExteriorDepthOffset)
                                        oGSettings.LeftSideT = 0
                                        oGSettings.LeftSideO = dSideOffset - oGSettings.LeftSideT
                                    End If
                                    If bSideRightCornerCoveredByWidow Then
                                        Dim dSideOffset As Single = dMiteredAllowanceSideOffsetSide2 + _
                                            GetMiteredCornerInfo_SideOffset_ByValues(bCornerJamb_Side2TurnedOffExteriorDepthAdjustment, _
                                                                                     dCornerJamb_Side2OriginalCutAngleInDegrees, _
                                                                                     clsExtJambSettings.PartWidth, _
                                                                                     clsExtJambSettings.ExteriorDepthOffset)
                                        oGSettings.RightSideT = 0
                                        oGSettings.RightSideO = dSideOffset - oGSettings.RightSideT
                                    End If
                                    If Not (dBevelSide1 = 0 And dBevelSide2 = 0) Then
                                        oMInstList.AddRange(AddBevelAndEdgeAngleInstructions(dBevelSide1, dBevelSide2))
                                        If (common.Windows(0).ProductConfiguration = ProductConfigurations.Grouped Or _
                                            common.Windows(0).ProductConfiguration = ProductConfigurations.Corner) And _
                                            (strOrientation = "Head" Or strOrientation = "Sill") Then
                                            oMInstList.Add(New MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", "Bow/Bay Head/Sill Casing/Xjmb"))
                                        Else
                                            oMInstList.Add(New MultilevelBomInstruction("Wood/Extrusion Length Rounding Group", "Bevels As Angles"))
                                        End If
                                    End If
                                    If strCmbndGeoBomGrpName <> "" Then
                                        oMInstList.Add(New MultilevelBomInstruction("GeoBomSegJoinCWIndex", strCmbndGeoBomGrpName))
                                    End If
                                    ' Always written for the jamb, even when the part width is 0
                                    ' or less.
                                    oMInstList.Add(New MultilevelBomInstruction("Part Width", CStr(clsExtJambSettings.PartWidth)))
                                    oMInstList.Add(New MultilevelBomInstruction("Part For Units", strPartUnitsName))
                                    oMInstList.Add(New MultilevelBomInstruction("Color", strColor))
                                    oMInstList.Add(New MultilevelBomInstruction("Species", strSpecies))
                                    If clsExtJambSettings.AddKerf Then
                                        oMInstList.Add(New MultilevelBomInstruction("Apply Drywall Return Kerf", "Yes"))
                                    End If
                                    ' Written unconditionally, and unlike the adapter's
                                    ' description, the jamb's always starts with the rounded face
                                    ' width.
                                    oMInstList.Add(New MultilevelBomInstruction("Face Width", CStr(clsExtJambSettings.FaceWidth)))
                                    Dim strJambFaceWidth As String = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(clsExtJambSettings.FaceWidth, 0.015625, GeneralMath.RoundDirection.Nearest)) & """"
                                    Dim strJambDescription As String = BOM_CreatePartDescription(strJambFaceWidth & " " & strJambPartType, strSpecies, "", strOrientation, False)
                                    ' Every jamb carries the complete-set name plus a per-side
                                    ' name.
                                    oMInstList.Add(New MultilevelBomInstruction("Component Part Name", "Extension Jambs-Complete Set"))
                                    ' Each of the four orientations gets its own second name. Any
                                    ' other orientation gets none.
                                    Select Case strOrientation
                                        Case "Head"
                                            oMInstList.Add(New MultilevelBomInstruction("Component Part Name 2", "Extension Jambs-Head"))
                                        Case "LeftSide"
                                            oMInstList.Add(New MultilevelBomInstruction("Component Part Name 2", "Extension Jambs-Left"))
                                        Case "RightSide"
                                            oMInstList.Add(New MultilevelBomInstruction("Component Part Name 2", "Extension Jambs-Right"))
                                        Case "Sill"
                                            oMInstList.Add(New MultilevelBomInstruction("Component Part Name 2", "Extension Jambs-Sill"))
                                    End Select
                                    ' Frame tagging uses the segment's first unit, as it does for
                                    ' the adapter.
                                    If clsExtJambSettings.AddToFrame Then
                                        oMInstList.Add(New MultilevelBomInstruction("BOM_AddToFrame", oSegsWinList_gSeg(0).ID.ToString))
                                    End If
                                    ' Created after the adapter, so when both are made for a
                                    ' segment they sit in the same assembly, adapter first.
                                    CreatePartGeoBOM_CreatePart(strJambDescription, clsExtJambSettings.Profile, "Wood Part", strJambPartType, _
                                                                dPartLengthAdjustment, oGSettings, common.Windows(0), oAsmblyBOM, oGSegs, oGSeg, oMInstList)
                                    ' Connection barbs are counted per wood-core unit whose
                                    ' first overlapping segment lies on this part. The
                                    ' quantity comes from that segment's length.
                                    If bListContainsVistaLuxe AndAlso Not bContainsComplementaryProduct Then
                                        Dim iRetainerClipQty As Integer = 0
                                        Dim iConnectionBarbQty As Integer = 0
                                        ' Each wood-core unit adds barbs for at most one of its
                                        ' own segments: the first one that overlaps this part's
                                        ' segment.
                                        For Each oCoreWindow As AWindow In oSegsWinList_gSeg
                                            If CC_IsVistaLuxeWoodCore(oCoreWindow) Then
                                                Dim oCoreSegs As CompSegment() = GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(New Object() {oCoreWindow}), False, False, True)
                                                For iCoreSeg As Integer = 0 To oCoreSegs.Length - 1
                                                    If DoLineSegmentsOverlap(oGSeg, oCoreSegs(iCoreSeg)) Then
                                                        ' The quantity depends on that unit segment's
                                                        ' length, not on the length of the jamb being made.
                                                        iConnectionBarbQty += GetVistaLuxeConnectionBarbQuantity(oCoreSegs(iCoreSeg).CompLength)
                                                        Exit For
                                                    End If
                                                Next
                                            End If
                                        Next
                                        If iRetainerClipQty > 0 Then
                                            If clsExtJambSettings.AddToFrame Then
                                                oMInstList.Add(New MultilevelBomInstruction("BOM_AddToFrame", oSegsWinList_gSeg(0).ID.ToString))
                                            End If
                                            CreatePartByLookup(oAsmblyBOM, "Hardware", "", "5154350", "X/Jb Retainer Clip", iRetainerClipQty, "", "Retainer Clip", "", oMInstList, Nothing)
                                            oMInstList.Add(New MultilevelBomInstruction("Applied To", "Extension Jamb Retainer Clip"))
                                            If clsExtJambSettings.AddToFrame Then
                                                oMInstList.Add(New MultilevelBomInstruction("BOM_AddToFrame", oSegsWinList_gSeg(0).ID.ToString))
                                            End If
                                            CreatePartByLookup(oAsmblyBOM, "Fastener", "", "5153950", "Screw #8X3/4 #2 SQFH SS", iRetainerClipQty * 3, "", "Extension Jamb Retainer Clip Screw", "", oMInstList, Nothing)
                                        End If
                                        If iConnectionBarbQty > 0 Then
                                            ' Barbs get a fixed cut length of 2.
                                            Dim dCutLength As Single = 2
                                            ' The cut length instruction goes into the shared list
                                            ' just before the barb is created.
                                            oMInstList.Add(New MultilevelBomInstruction("Cut Length", CStr(dCutLength)))
                                            If clsExtJambSettings.AddToFrame Then
                                                oMInstList.Add(New MultilevelBomInstruction("BOM_AddToFrame", oSegsWinList_gSeg(0).ID.ToString))
                                            End If
                                            ' Barbs go into the same assembly as the jamb, and
                                            ' they follow its frame tag when it has one.
                                            CreatePartByLookup(oAsmblyBOM, "Vinyl Component", "B5211", "5157550", "Connection Barb", iConnectionBarbQty, "", "Connection Barb", "", oMInstList, Nothing)
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If

                    ' Parts are combined first, and the shipping loop works on the combined
                    ' list. Parts already routed to a frame are left alone. The rest either
                    ' ship loose when jambs are not applied or, if they carry a Radius
                    ' instruction, are checked for a production line.
                    If oAsmblyBOM.Parts.Count > 0 Then
                        ' Combining runs before the shipping flags are set, so the loop below sees
                        ' only the combined parts.
                        CreatePartGeoBom_CombineGeoBomParts(oAsmblyBOM)
                        Dim oRadiusParts As New MultilevelBomPartList
                        For Each oPart As MultilevelBomPart In oAsmblyBOM.Parts
                            ' Parts already tagged for a frame are skipped here. They leave the
                            ' assembly later, when they are moved.
                            If oPart.Instructions("BOM_AddToFrame") Is Nothing Then
                                ' Both "No" and "Component Back-Order" ship loose. Hardware
                                ' part types also get the loose accessories flag and extension
                                ' jambs the loose jambs flag. Radius handling is reached only
                                ' when the jambs are applied.
                                If strJInt_Applied = "No" Or strJInt_Applied = "Component Back-Order" Then
                                    AddBomPartInstruction(oPart, oAsmblyBOM, "Ship Loose", "Yes")
                                    ' Reads back the part type recorded when the part was created,
                                    ' to choose which loose flag it gets.
                                    Dim strPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))
                                    If strPartType = "Retainer Clip" Or strPartType = "Extension Jamb Retainer Clip Screw" Or strPartType = "Connection Barb" Then
                                        AddBomPartInstruction(oPart, oAsmblyBOM, "Loose Accessories Hardware", "Yes")
                                    ElseIf strPartType = "Extension Jamb" Then
                                        AddBomPartInstruction(oPart, oAsmblyBOM, "Loose Jambs", "Yes")
                                    End If
                                ElseIf oPart.Instructions("Radius") IsNot Nothing Then
                                    ' Collected first and handled after this loop, because
                                    ' handling may add instructions to these parts.
                                    oRadiusParts.Add(oPart)
                                End If
                            End If
                        Next
                        For Each oRadiusPart As MultilevelBomPart In oRadiusParts
                            ' A radius part without a unit-name instruction stays in the assembly
                            ' untouched.
                            If oRadiusPart.Instructions("Part For Units") IsNot Nothing Then
                                ' Only the first unit named on the part is used. The names are
                                ' VisualIndicator values joined with ", ", so Trim removes the
                                ' space that follows each comma.
                                Dim strUnits As String() = Split(oRadiusPart.Instructions("Part For Units").Value, ",")
                                If strUnits.Length > 0 Then
                                    ' The unit is matched by VisualIndicator within the group. If
                                    ' none matches, the part stays in the assembly.
                                    For Each oUnitWindow As AWindow In SMG.WIDs
                                        If oUnitWindow.VisualIndicator = Trim(strUnits(0)) Then
                                            ' Any exception from the library call is swallowed,
                                            ' and the part then stays in the assembly.
                                            Try
                                                ' Asks a routing function, through the library
                                                ' object, for the production line, passing the
                                                ' matched unit's common and the whole assembly.
                                                Dim strProductionLine As String = CStr(LibraryObject.RunPKLibraryClassFunction(1029, _
                                                                                                                              "BillOfMaterials_Routings_AssemblyInstructions", _
                                                                                                                              "GetProductionLine_Wrapping_Wood", _
                                                                                                                              New Object() {oUnitWindow.ParentCommon, oAsmblyBOM}))
                                                Select Case strProductionLine
                                                    Case ""
                                                        'no production line, the part stays with the assembly
                                                    Case "Radius and Direct Set Assembly", "Radius Door Assembly", "Fort Collins Window and Door Assembly"
                                                        'these lines keep the part with the assembly
                                                    Case Else
                                                        ' Must run before the loose-assembly count and the
                                                        ' move loop below, which both act on BOM_AddToFrame.
                                                        ' Any production line other than the listed ones
                                                        ' sends the radius part to the frame of the unit
                                                        ' named first on the part.
                                                        AddBomPartInstruction(oRadiusPart, oAsmblyBOM, "BOM_AddToFrame", oUnitWindow.ID.ToString)
                                                End Select
                                            Catch ex As Exception
                                            End Try
                                            ' Only the first unit with a matching indicator is
                                            ' used, even if the call above threw.
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        Next
                        ' Pairs the assembly with the common that must receive it.
                        Dim clsAssemblyWithParts As New clsMilenixWoodXJBInfoAssembyWithParts
                        clsAssemblyWithParts.oAssembly = oAsmblyBOM
                        ' The owner is the common of the entry's first unit, which can differ
                        ' from this common when a group spans several commons.
                        clsAssemblyWithParts.oCommon = oClsInfoWindowList.oWList(0).ParentCommon
                        oClsInfoAssWPartsList.Add(clsAssemblyWithParts)
                    End If
                Next
            Next

            ' Counts assemblies that still hold at least one part with no BOM_AddToFrame
            ' instruction. Numbering applies only when two or more exist: a single assembly
            ' keeps the bare name "Extension Jambs", while two become "Extension Jambs 1" and
            ' "Extension Jambs 2".
            Dim iLooseAssemblyCount As Integer = 0
            For iAsm As Integer = 0 To oClsInfoAssWPartsList.Count - 1
                ' One untagged part is enough to count an assembly, so each assembly adds at most
                ' one.
                For Each oPart As MultilevelBomPart In oClsInfoAssWPartsList(iAsm).oAssembly.Parts
                    If oPart.Instructions("BOM_AddToFrame") Is Nothing Then
                        iLooseAssemblyCount += 1
                        Exit For
                    End If
                Next
            Next
            ' Advances only for assemblies that are kept, and only when numbering applies.
            Dim iAssemblyNumber As Integer = 0
            For iAsm As Integer = 0 To oClsInfoAssWPartsList.Count - 1
                Dim oAssembly As MultilevelBom = oClsInfoAssWPartsList(iAsm).oAssembly
                ' Moved parts are removed only after the For Each ends, so the parts
                ' collection is not changed while it is being enumerated. A part is removed
                ' even when its target is not found or has neither a frame BOM nor a property
                ' bag, so it leaves the assembly without being placed.
                Dim oMovedParts As New MultilevelBomPartList
                ' Every frame-tagged part leaves the assembly whatever its target. Untagged parts
                ' stay.
                For Each oPart As MultilevelBomPart In oAssembly.Parts
                    If oPart.Instructions("BOM_AddToFrame") IsNot Nothing Then
                        oMovedParts.Add(oPart)
                        Dim oTargetWindow As AWindow = Nothing
                        ' The target is found by comparing the ID string written into the
                        ' instruction, and only among the group's units.
                        For Each tempWindow As AWindow In SMG.WIDs
                            If tempWindow.ID.ToString = oPart.Instructions("BOM_AddToFrame").Value Then
                                oTargetWindow = tempWindow
                                Exit For
                            End If
                        Next
                        If oTargetWindow IsNot Nothing Then
                            ' A target in this common goes straight into its Unit/Frame BOM. A
                            ' target in another common is parked in its property bag under a
                            ' per-window key, and the pick-up branch at the top attaches it
                            ' when that common is processed.
                            If common.Windows.Contains(oTargetWindow) Then
                                Dim oUnitBom As MultilevelBom = oTargetWindow.MultiLevelBOM("Unit")
                                Dim oFrameBom As MultilevelBom = Nothing
                                If oUnitBom IsNot Nothing Then
                                    oFrameBom = oUnitBom("Frame")
                                End If
                                If oFrameBom IsNot Nothing Then
                                    ' Parts are attached one at a time to the target unit's frame
                                    ' BOM.
                                    oFrameBom.Parts.Add(oPart)
                                End If
                            ElseIf oTargetWindow.PropertyBag IsNot Nothing Then
                                ' Parts for a unit of another common collect in one list per unit.
                                ' The pick-up branch attaches that whole list and removes the key.
                                If oTargetWindow.PropertyBag.ContainsKey("WoodAddExtensionJambParts_MoveToFrame::" & oTargetWindow.ID.ToString) Then
                                    oTargetWindow.PropertyBag("WoodAddExtensionJambParts_MoveToFrame::" & oTargetWindow.ID.ToString).Add(oPart)
                                Else
                                    Dim oPartList As New MultilevelBomPartList
                                    oPartList.Add(oPart)
                                    AddToPropertyBag(oTargetWindow.PropertyBag, "WoodAddExtensionJambParts_MoveToFrame::" & oTargetWindow.ID.ToString, oPartList)
                                End If
                            End If
                        End If
                    End If
                Next
                For Each oMovedPart As MultilevelBomPart In oMovedParts
                    oAssembly.Parts.Remove(oMovedPart)
                Next
                ' After the removal loop, no remaining part carries a frame tag. The count taken
                ' earlier therefore equals the number of assemblies kept here, and the numbers run
                ' 1, 2 and so on with no gaps.
                If oAssembly.Parts.Count > 0 Then
                    If iLooseAssemblyCount > 1 Then
                        iAssemblyNumber += 1
                        oAssembly.Name &= " " & CStr(iAssemblyNumber)
                    End If
                    ' A null owner, or this common, takes the assembly directly. Assemblies
                    ' owned by another common are parked under that common's key, and the
                    ' pick-up branch adds them to its BOM.
                    If oClsInfoAssWPartsList(iAsm).oCommon Is Nothing OrElse oClsInfoAssWPartsList(iAsm).oCommon Is common Then
                        common.MultiLevelBOM.Add(oAssembly)
                    ElseIf oClsInfoAssWPartsList(iAsm).oCommon IsNot Nothing AndAlso oClsInfoAssWPartsList(iAsm).oCommon.PropertyBag IsNot Nothing Then
                        If oClsInfoAssWPartsList(iAsm).oCommon.PropertyBag.ContainsKey("WoodAddExtensionJambParts_MoveToCommon::" & oClsInfoAssWPartsList(iAsm).oCommon.ID.ToString) Then
                            oClsInfoAssWPartsList(iAsm).oCommon.PropertyBag("WoodAddExtensionJambParts_MoveToCommon::" & oClsInfoAssWPartsList(iAsm).oCommon.ID.ToString).Add(oAssembly)
                        Else
                            Dim oBomList As New MultilevelBom
                            oBomList.Add(oAssembly)
                            AddToPropertyBag(oClsInfoAssWPartsList(iAsm).oCommon.PropertyBag, "WoodAddExtensionJambParts_MoveToCommon::" & oClsInfoAssWPartsList(iAsm).oCommon.ID.ToString, oBomList)
                        End If
                    End If
                End If
            Next

            'fillers where adjoining casement frames differ in size
            For Each oStandAloneWindowList As WindowList In oStandAloneWindowLists
                Dim bHasCasementFrame As Boolean = False
                For Each tempWindow As AWindow In oStandAloneWindowList
                    ' Called only as a test; nothing written to the zero and empty arguments
                    ' is used.
                    If WoodAddExtensionJambParts_GetXJBAndAdapterSettings_GetWoodCasementFrameSize(tempWindow, 0, 0, 0, "") Then
                        bHasCasementFrame = True
                        Exit For
                    End If
                Next
                If bHasCasementFrame Then
                    ' Outline segments of this stand-alone list. Each one is checked separately
                    ' for differing frame sizes.
                    Dim clsListWrapHelper As MilenixAdvancedWrappingInfo = GetMilenixAdvancedWrappingInfo(oStandAloneWindowList)
                    If clsListWrapHelper.oSegs IsNot Nothing Then
                        For iListSeg As Integer = 0 To clsListWrapHelper.oSegs.Length - 1
                            Dim oListSeg As CompSegment = clsListWrapHelper.oSegs(iListSeg)
                            Dim strListOrientation As String = oListSeg.Orientation.ToString
                            Dim oListSegWindows As WindowList = clsListWrapHelper.oSegsWindowLists(iListSeg)
                            ' Segments with no units are skipped.
                            If oListSegWindows.Count > 0 Then
                                Dim oFillerCheckWindows As New WindowList
                                ' Starts with the segment's own units, then adds the units on the
                                ' first group outline segment that it overlaps.
                                oFillerCheckWindows.AddRange(oListSegWindows)
                                If clsMilenixAdvWrapHelper.oSegs IsNot Nothing Then
                                    For iSMGSeg As Integer = 0 To clsMilenixAdvWrapHelper.oSegs.Length - 1
                                        If DoLineSegmentsOverlap(oListSeg, clsMilenixAdvWrapHelper.oSegs(iSMGSeg)) Then
                                            For Each tempWindow As AWindow In clsMilenixAdvWrapHelper.oSegsWindowLists(iSMGSeg)
                                                If Not oFillerCheckWindows.Contains(tempWindow) Then
                                                    oFillerCheckWindows.Add(tempWindow)
                                                End If
                                            Next
                                            Exit For
                                        End If
                                    Next
                                End If
                                Dim bCheckFrameSizes As Boolean = True
                                ' Also adds the windows listed on each non-None mull of this
                                ' segment's units on the segment's side, without duplicates.
                                For Each oSegWindow As AWindow In oListSegWindows
                                    Select Case oListSeg.Orientation
                                        Case Orientation.Head
                                            For Each oMull As Mull In oSegWindow.TopMulls
                                                If oMull.MullType <> MullTypes.None Then
                                                    For Each oMulledWindow As AWindow In oMull.BottomWindows
                                                        If Not oFillerCheckWindows.Contains(oMulledWindow) Then
                                                            oFillerCheckWindows.Add(oMulledWindow)
                                                        End If
                                                    Next
                                                End If
                                            Next
                                        Case Orientation.Sill
                                            For Each oMull As Mull In oSegWindow.BottomMulls
                                                If oMull.MullType <> MullTypes.None Then
                                                    For Each oMulledWindow As AWindow In oMull.TopWindows
                                                        If Not oFillerCheckWindows.Contains(oMulledWindow) Then
                                                            oFillerCheckWindows.Add(oMulledWindow)
                                                        End If
                                                    Next
                                                End If
                                            Next
                                        Case Orientation.LeftSide
                                            For Each oMull As Mull In oSegWindow.LeftMulls
                                                If oMull.MullType <> MullTypes.None Then
                                                    For Each oMulledWindow As AWindow In oMull.RightWindows
                                                        If Not oFillerCheckWindows.Contains(oMulledWindow) Then
                                                            oFillerCheckWindows.Add(oMulledWindow)
                                                        End If
                                                    Next
                                                End If
                                            Next
                                        Case Orientation.RightSide
                                            For Each oMull As Mull In oSegWindow.RightMulls
                                                If oMull.MullType <> MullTypes.None Then
                                                    For Each oMulledWindow As AWindow In oMull.LeftWindows
                                                        If Not oFillerCheckWindows.Contains(oMulledWindow) Then
                                                            oFillerCheckWindows.Add(oMulledWindow)
                                                        End If
                                                    Next
                                                End If
                                            Next
                                    End Select
                                Next
                                ' Sizes can differ only between at least two units, so smaller
                                ' lists are skipped.
                                If oFillerCheckWindows.Count > 1 Then
                                    Dim dSmallestFrameSize As Single = 0
                                    Dim dFirstFrameSize As Single = 0
                                    Dim bFrameSizesDiffer As Boolean = False
                                    For Each tempWindow As AWindow In oFillerCheckWindows
                                        Dim dSillFrameSize As Single = 0
                                        Dim dSideFrameSize As Single = 0
                                        Dim dHeadFrameSize As Single = 0
                                        Dim strFrameStyle As String = ""
                                        ' Units that report no casement frame size are left out of
                                        ' the comparison.
                                        If WoodAddExtensionJambParts_GetXJBAndAdapterSettings_GetWoodCasementFrameSize(tempWindow, dSillFrameSize, dSideFrameSize, dHeadFrameSize, strFrameStyle) Then
                                            Dim dFrameSize As Single = 0
                                            Select Case strListOrientation
                                                Case "Sill"
                                                    dFrameSize = dSillFrameSize
                                                Case "LeftSide", "RightSide"
                                                    dFrameSize = dSideFrameSize
                                                Case "Head"
                                                    dFrameSize = dHeadFrameSize
                                            End Select
                                            ' Zero stands for "no size yet". The first size sets
                                            ' both the baseline and the smallest, and any later
                                            ' size below the smallest becomes the new smallest.
                                            If dSmallestFrameSize = 0 Then
                                                dFirstFrameSize = dFrameSize
                                                dSmallestFrameSize = dFrameSize
                                            ElseIf dFrameSize < dSmallestFrameSize Then
                                                dSmallestFrameSize = dFrameSize
                                            End If
                                            ' Each size is compared with the first, so any two
                                            ' different sizes set the flag. Sizes 1.8125, 1.5 and
                                            ' 1.5 give a first size of 1.8125, a smallest of 1.5,
                                            ' and True.
                                            If dFrameSize <> dFirstFrameSize Then
                                                bFrameSizesDiffer = True
                                            End If
                                        End If
                                    Next
                                    If bFrameSizesDiffer Then
                                        ' Builds the outline of all the compared units together.
                                        Dim oCheckSegs As CompSegment() = RotateCompSegments(GetConfigurationsCompSegs_ADPTempWorkaround(oFillerCheckWindows, False, False, True))
                                        If oCheckSegs IsNot Nothing Then
                                            For iCheckSeg As Integer = 0 To oCheckSegs.Length - 1
                                                ' Only the first outline segment that overlaps this
                                                ' list segment is used. The Exit For after the unit
                                                ' loop ends the search.
                                                If DoLineSegmentsOverlap(oListSeg, oCheckSegs(iCheckSeg)) Then
                                                    For Each oCheckWindow As AWindow In oFillerCheckWindows
                                                        Dim dCheckSillSize As Single = 0
                                                        Dim dCheckSideSize As Single = 0
                                                        Dim dCheckHeadSize As Single = 0
                                                        Dim strCheckFrameStyle As String = ""
                                                        If WoodAddExtensionJambParts_GetXJBAndAdapterSettings_GetWoodCasementFrameSize(oCheckWindow, dCheckSillSize, dCheckSideSize, dCheckHeadSize, strCheckFrameStyle) Then
                                                            Dim dCheckFrameSize As Single = 0
                                                            Select Case strListOrientation
                                                                Case "Sill"
                                                                    dCheckFrameSize = dCheckSillSize
                                                                Case "LeftSide", "RightSide"
                                                                    dCheckFrameSize = dCheckSideSize
                                                                Case "Head"
                                                                    dCheckFrameSize = dCheckHeadSize
                                                            End Select
                                                            ' Units at the smallest size get no filler. Only
                                                            ' larger ones are padded down to it.
                                                            If dCheckFrameSize > dSmallestFrameSize Then
                                                                Dim strFillerType As String = ""
                                                                ' Only differences of exactly 0.3125 or 0.5 get a
                                                                ' filler, chosen by whether the frame style is
                                                                ' "Stepped". Any other difference gets none. Sizes
                                                                ' 1.5 and 1.8125 differ by 0.3125, so the 1.8125
                                                                ' unit gets one.
                                                                Select Case dCheckFrameSize - dSmallestFrameSize
                                                                    ' Select Case compares the Single difference for
                                                                    ' exact equality. 0.3125 and 0.5 are exact binary
                                                                    ' fractions, so sizes such as 1.8125 and 1.5
                                                                    ' subtract to an exact match.
                                                                    Case 0.3125
                                                                        If strCheckFrameStyle = "Stepped" Then
                                                                            strFillerType = "4272"
                                                                        Else
                                                                            strFillerType = "4199"
                                                                        End If
                                                                    Case 0.5
                                                                        If strCheckFrameStyle = "Stepped" Then
                                                                            strFillerType = "4267"
                                                                        Else
                                                                            strFillerType = "4269"
                                                                        End If
                                                                End Select
                                                                If strFillerType <> "" Then
                                                                    ' The filler is recorded against the first of this
                                                                    ' unit's own segments that overlaps the outline
                                                                    ' segment.
                                                                    Dim oWindowSegs As CompSegment() = RotateCompSegments(GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(New Object() {oCheckWindow}), False, False, True))
                                                                    If oWindowSegs IsNot Nothing Then
                                                                        For iWindowSeg As Integer = 0 To oWindowSegs.Length - 1
                                                                            If DoLineSegmentsOverlap(oCheckSegs(iCheckSeg), oWindowSegs(iWindowSeg)) Then
                                                                                ' At most one filler per unit and segment index; the
                                                                                ' first one recorded wins.
                                                                                Dim bFillerExists As Boolean = False
                                                                                For Each oFiller As clsMilenixWoodXJBInfoFillers In oClsInfoFillerList
                                                                                    If oFiller.oWindow Is oCheckWindow AndAlso oFiller.iSegIndex = iWindowSeg Then
                                                                                        bFillerExists = True
                                                                                        Exit For
                                                                                    End If
                                                                                Next
                                                                                If bFillerExists Then
                                                                                    Exit For
                                                                                End If
                                                                                Dim oNewFiller As New clsMilenixWoodXJBInfoFillers
                                                                                oNewFiller.oWindow = oCheckWindow
                                                                                oNewFiller.iSegIndex = iWindowSeg
                                                                                oNewFiller.strFillerType = strFillerType
                                                                                oClsInfoFillerList.Add(oNewFiller)
                                                                                Exit For
                                                                            End If
                                                                        Next
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    Next
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next

            Dim oFillerWindows As New WindowList
            ' Lists each unit with a filler once, in the order its first filler was recorded.
            For Each oFiller As clsMilenixWoodXJBInfoFillers In oClsInfoFillerList
                If Not oFillerWindows.Contains(oFiller.oWindow) Then
                    oFillerWindows.Add(oFiller.oWindow)
                End If
            Next
            For Each oFillerWindow As AWindow In oFillerWindows
                ' A separate Fillers BOM per unit. It only holds the created parts until they are
                ' moved to that unit's frame.
                Dim oFillerBOM As New MultilevelBom("Fillers", 1)
                ' Segments come from the same call used when the filler was recorded, so the
                ' stored segment index matches this loop.
                Dim oFillerSegs As CompSegment() = RotateCompSegments(GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(New Object() {oFillerWindow}), False, False, True))
                If oFillerSegs IsNot Nothing Then
                    For iFillerSeg As Integer = 0 To oFillerSegs.Length - 1
                        Dim oFillerSeg As CompSegment = oFillerSegs(iFillerSeg)
                        Dim strFillerOrientation As String = oFillerSeg.Orientation.ToString
                        For Each oFiller As clsMilenixWoodXJBInfoFillers In oClsInfoFillerList
                            ' Records are matched by unit reference and segment index. Records
                            ' with an empty type are skipped.
                            If oFiller.oWindow Is oFillerWindow AndAlso oFiller.iSegIndex = iFillerSeg AndAlso oFiller.strFillerType <> "" Then
                                Dim strFillerPartType As String = "Frame Filler"
                                Dim strFillerDescription As String = strFillerPartType
                                Dim dFillerPartWidth As Single = 0
                                Dim strFillerColor As String = strColor
                                ' Default depth is 0.6875. The two non-stepped profiles take a
                                ' depth equal to the size difference they were chosen for,
                                ' 0.3125 and 0.5.
                                Dim dFillerDepth As Single = 0.6875
                                Select Case oFiller.strFillerType
                                    Case "4264"
                                        strFillerPartType = "Extension Jamb"
                                        strFillerDescription = strFillerPartType & " (Filler)"
                                        dFillerPartWidth = 0.3125
                                        strFillerColor = "Unfinished"
                                    Case "4272", "4267"
                                        'stepped fillers keep the standard depth
                                    Case "4199"
                                        dFillerDepth = 0.3125
                                    Case "4269"
                                        dFillerDepth = 0.5
                                End Select
                                ' Only a filler with a positive part width gets a Part Width
                                ' instruction and a width prefix in its description.
                                If dFillerPartWidth > 0 Then
                                    oMInstList.Add(New MultilevelBomInstruction("Part Width", CStr(dFillerPartWidth)))
                                    Dim strFillerWidth As String = CommonConstants.Num2Frac(dFillerPartWidth) & """"
                                    strFillerDescription = strFillerWidth & " " & strFillerDescription
                                End If
                                strFillerDescription = BOM_CreatePartDescription(strFillerDescription, strSpecies, "", strFillerOrientation, False)
                                ' Each filler carries a color and a species. The color is the
                                ' interior extension-jamb color unless the type replaced it.
                                oMInstList.Add(New MultilevelBomInstruction("Color", strFillerColor))
                                oMInstList.Add(New MultilevelBomInstruction("Species", strSpecies))
                                Dim dSillSize As Single = 0
                                Dim dSideSize As Single = 0
                                Dim dHeadSize As Single = 0
                                Dim strFillerFrameStyle As String = ""
                                ' The Boolean result is ignored here. Only the sizes are used, to
                                ' derive the per-side values below.
                                WoodAddExtensionJambParts_GetXJBAndAdapterSettings_GetWoodCasementFrameSize(oFillerWindow, dSillSize, dSideSize, dHeadSize, strFillerFrameStyle)
                                ' The sill and the head swap joint codes relative to the
                                ' sides.
                                Dim strMainJoint As String = "HD"
                                Dim strEndJoint As String = "SL"
                                Dim strSillJoint As String = "SL"
                                Select Case strFillerOrientation
                                    Case "Sill"
                                        strEndJoint = "HD"
                                        strSillJoint = "SD"
                                    Case "LeftSide", "RightSide"
                                        'sides keep the default joints
                                    Case "Head"
                                        strMainJoint = "SD"
                                        strEndJoint = "SL"
                                End Select
                                ' Per-side values are the filler depth minus the unit's frame
                                ' size on that side, in sill, side, head, side order. A depth
                                ' of 0.5 over a 1.5 side frame gives -1.0.
                                CreatePartGeoBOM_GetCompSettings(dFillerDepth, dFillerDepth, dFillerDepth, dFillerDepth, _
                                                                 dFillerDepth - dSillSize, dFillerDepth - dSideSize, dFillerDepth - dHeadSize, dFillerDepth - dSideSize, _
                                                                 "", "", "", strMainJoint, strMainJoint, strMainJoint, strMainJoint, strMainJoint, _
                                                                 strEndJoint, strEndJoint, strSillJoint, "", "", "", oGSettings)
                                ' Fillers get no length adjustment and are created in the unit's
                                ' own filler BOM.
                                CreatePartGeoBOM_CreatePart(strFillerDescription, oFiller.strFillerType, "Wood Part", strFillerPartType, 0, _
                                                            oGSettings, common.Windows(0), oFillerBOM, oFillerSegs, oFillerSeg, oMInstList)
                            End If
                        Next
                    Next
                End If
                ' Fillers go on the unit's own frame: directly when the unit belongs to this
                ' common, otherwise parked in its property bag for its own common.
                If oFillerBOM.Parts.Count > 0 Then
                    For Each oFillerPart As MultilevelBomPart In oFillerBOM.Parts
                        ' Every filler part goes to the unit its Fillers BOM was built for.
                        Dim oTargetWindow As AWindow = oFillerWindow
                        If oTargetWindow IsNot Nothing Then
                            If common.Windows.Contains(oTargetWindow) Then
                                Dim oUnitBom As MultilevelBom = oTargetWindow.MultiLevelBOM("Unit")
                                Dim oFrameBom As MultilevelBom = Nothing
                                If oUnitBom IsNot Nothing Then
                                    oFrameBom = oUnitBom("Frame")
                                End If
                                If oFrameBom IsNot Nothing Then
                                    oFrameBom.Parts.Add(oFillerPart)
                                End If
                            ElseIf oTargetWindow.PropertyBag IsNot Nothing Then
                                If oTargetWindow.PropertyBag.ContainsKey("WoodAddExtensionJambParts_MoveToFrame::" & oTargetWindow.ID.ToString) Then
                                    ' Fillers use the same per-window key as moved jamb and
                                    ' adapter parts, so the pick-up branch attaches them all in
                                    ' one list.
                                    oTargetWindow.PropertyBag("WoodAddExtensionJambParts_MoveToFrame::" & oTargetWindow.ID.ToString).Add(oFillerPart)
                                Else
                                    Dim oPartList As New MultilevelBomPartList
                                    oPartList.Add(oFillerPart)
                                    AddToPropertyBag(oTargetWindow.PropertyBag, "WoodAddExtensionJambParts_MoveToFrame::" & oTargetWindow.ID.ToString, oPartList)
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        End If
    End Sub

#End Region

End Class
