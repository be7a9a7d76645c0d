' Works out routing and glass-matching details for window units while bills of materials and
' routings are built. One public check reports, as text, whether a lone crank-out casement
' qualifies for a single-box routing. The private helpers do four jobs: pick a transom workcenter
' from attribute-table rows keyed by series and profile; choose a final-assembly destination for
' externally sourced special-order units from their mulls and production line; match a glass BOM
' assembly to a glass sub-unit; and gather sub-units by name or by door-panel type. The helpers
' share no state, and each reads only the window model and question answers passed to it.
Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary
    ''' <summary>
    ''' The result is the Boolean converted to its string form, so callers get "True" or "False".
    ''' The flag is set and never cleared, so one qualifying pass through the nested loops makes the
    ''' answer true.
    ''' </summary>
    Public Function IsCasementUltraSingleBox(ByVal Common As VSACommon, ByVal strAssemblyName As String) As String
        Dim blnCasementUltraSingleBox As Boolean = False
        For icntWin As Integer = 0 To Common.Windows.Count - 1
            For icntBom As Integer = 0 To Common.Windows(icntWin).MultiLevelBOM.Count - 1
                'Retreive the necessary Input questions.
                Dim strSeriesName As String = Common.Windows(icntWin).SeriesName.ToString
                ' A French casement product tree is one of the exclusions in the test below.
                Dim strProdTree As String = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, Common.Windows(icntWin))
                Dim blnIsRadiusHead As Boolean = CC_IsRadiusHead(Common.Windows(icntWin))
                Dim blnIsGeometric As Boolean = CC_IsGeometric(Common.Windows(icntWin))

                ' Configuration, casing, sill nosing and performance are read from the first
                ' window and its parent wrapping, not from the window being looped, so these four
                ' answers are the same on every pass.
                Dim strConfiguration As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Model", False, "")
                Dim strSidingCasingJambTrim As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")
                Dim strSillNose As String = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Sill Nosing", True, "")
                Dim strPerfomance As String = GetQuestionCurrentBackEndValue(Common.Windows(0), "Performance", "Performance", True, "")
                ' Width and height limits are inclusive: a 36 by 72 unit passes, while one 36.5
                ' wide fails.
                Dim dblWindowWidth As Single = Common.Windows(icntWin).Width
                Dim dblWindowHeight As Single = Common.Windows(icntWin).Height
                'Determine the condition to select the  "Casement Window Specs-Crank Out Ultra Series" routing workcenter.
                If strSeriesName = "Ultra Series" And Common.Windows.Count = 1 And blnIsRadiusHead =  False And blnIsGeometric = False And Not strProdTree = "French Casement" _
                     And strConfiguration = "Crank Out" And dblWindowWidth <= 36 And dblWindowHeight <= 72 And strSidingCasingJambTrim = "No Casing" _
                     And strSillNose = "No Sill Nosing" And strPerfomance = "Standard Performance" Then
                    blnCasementUltraSingleBox = True
                End If
            Next
        Next
        ' Implicit Boolean-to-String conversion produces the text returned to the caller.
        Dim retString As String = blnCasementUltraSingleBox
        Return retString
    End Function
    ''' <summary>
    ''' Returns either a workcenter name or, for the Sash assembly, the transom "produced like"
    ''' value. Both come from attribute rows keyed by series and profile, and the workcenter may
    ''' then be adjusted for direct-set profiles and nearby doors.
    ''' </summary>
    Private Function GetTransomWorkCenterFromAttributeTable(ByVal oWindow As AWindow, ByVal strAssemblyName As String) As String
        Dim strWorkCenterFromTable As String = ""
        Dim strTransomProducedLikeInTable As String = ""

        Dim strCommand As String
        Dim strSeriesIDandProfile As String
        Dim blnKKronYes As Boolean
        Dim strExteriorColor As String

        Dim dtwithKKron As DataTable
        ' Radius-head and geometric units skip the table lookup and always route to radius and
        ' direct set assembly.
        If CC_IsRadiusHead(oWindow) Then Return "Radius and Direct Set Assembly"
        If CC_IsGeometric(oWindow) Then Return "Radius and Direct Set Assembly"

        Dim strPlannerInputProfile As String = ""
        ' The profile is taken only when the group and question both exist and the question is
        ' visible. Otherwise it stays empty, and an empty profile is treated like a direct-set
        ' profile in the mull-group check further down.
        If oWindow.QuestionGroups("Unit") IsNot Nothing AndAlso oWindow.QuestionGroups("Unit").Questions("Profile") IsNot Nothing Then
            If oWindow.QuestionGroups("Unit").Questions("Profile").Visible Then strPlannerInputProfile = oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString
        End If

        Dim strRegions As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
        Dim strFrameType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")
        ' This combination of model answer, series and frame type forces a fixed profile value,
        ' which replaces whatever the planner entered.
        If strRegions = "Match XL Sterling Profile" And Not oWindow.SeriesName = "Heritage Series" And Not strFrameType = "Direct Set" Then strPlannerInputProfile = "URDHSS"

        Dim strPanel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")
        Dim strThickness As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True, "")

        ' The finish flag is true only when the frame's exterior finish equals the finish string
        ' tested here. It gates the finish-specific rule rows below.
        strExteriorColor = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Finish
        blnKKronYes = (strExteriorColor = "K-Kron")

        ' Forms the lookup key, for example series S with profile CDS gives "S-CDS". An empty
        ' profile gives "S-" instead.
        strSeriesIDandProfile = oWindow.SeriesName & "-" & strPlannerInputProfile

        ' Single quotes are doubled so the key stays one SQL string literal. Each row holds the
        ' produced-like value (AttrValue), a rule selector (Attr2) and a workcenter (Attr3).
        strCommand = "SELECT AttrValue, Attr2, Attr3 FROM Attributes WHERE GroupID = 374 AND Attr1 = '" & strSeriesIDandProfile.Replace("'", "''") & "'"
        dtwithKKron = Nothing
        FillAttributeDataset(strCommand, dtwithKKron)

        ' Rows are scanned in order, and each matching row overwrites the earlier pick, so the
        ' last matching row wins. The "-" row always matches, "Narrow" needs a panel other than
        ' Wide Stiles, and "Wide" needs Wide Stiles.
        For Each dr As DataRow In dtwithKKron.Rows
            Select Case dr("Attr2")
                Case "-"
                    strWorkCenterFromTable = dr("Attr3")
                    strTransomProducedLikeInTable = dr("AttrValue")
                Case "Narrow"
                    If Not strPanel = "Wide Stiles" Then
                        strWorkCenterFromTable = dr("Attr3")
                        strTransomProducedLikeInTable = dr("AttrValue")
                    End If
                Case "Wide"
                    If strPanel = "Wide Stiles" Then
                        strWorkCenterFromTable = dr("Attr3")
                        strTransomProducedLikeInTable = dr("AttrValue")
                    End If
                Case "KKRON"
                    If blnKKronYes Then
                        strWorkCenterFromTable = dr("Attr3")
                        strTransomProducedLikeInTable = dr("AttrValue")
                    End If
                Case "Narrow-KKRON"
                    ' The doubled quote is an escaped inch mark inside the literal. Example: with
                    ' the finish, Wide Stiles and a 1 3/4 inch thickness, both this row and the
                    ' Wide-KKRON row match, so table order decides between them.
                    If blnKKronYes And (Not strPanel = "Wide Stiles" Or strThickness = "1 3/4""") Then
                        strWorkCenterFromTable = dr("Attr3")
                        strTransomProducedLikeInTable = dr("AttrValue")
                    End If
                Case "Wide-KKRON"
                    If blnKKronYes And (strPanel = "Wide Stiles" Or Not strThickness = "1 3/4""") Then
                        strWorkCenterFromTable = dr("Attr3")
                        strTransomProducedLikeInTable = dr("AttrValue")
                    End If
            End Select
        Next
        ' For the Sash assembly the produced-like value is returned unless it is "-" or "N/A".
        ' When no row matched, it is still empty, and that empty string is returned.
        If strAssemblyName = "Sash" And Not strTransomProducedLikeInTable = "-" And Not strTransomProducedLikeInTable = "N/A" Then Return strTransomProducedLikeInTable

        'changed 4/2/2013-for Tickets Task #21663
        If strWorkCenterFromTable = "Swing Door Transom Assembly" Then
            ' A swing-door transom with one of these direct-set profiles drops to radius and
            ' direct set assembly. This happens only if no window in the whole order is an
            ' exterior door.
            Select Case strPlannerInputProfile
                Case "UCDS706", "UCBDS706", "UODS706", "CDS", "DHDS", "UEPCBDS706", "UXLCBDS706"
                    'also done 4/24/2013 in DIRECT SET
                    Dim oOtherWindow As AWindow
                    ' Any single exterior door in the order keeps the swing-door workcenter.
                    Dim blnExteriorDoor As Boolean = False
                    For Each oOtherWindow In oWindow.ParentCommon.Windows
                        If CC_IsExteriorDoor(oOtherWindow) Then blnExteriorDoor = True
                    Next
                    If Not blnExteriorDoor Then strWorkCenterFromTable = "Radius and Direct Set Assembly"
            End Select

        End If

        'changed 4/24/2013 in DIRECT SET
        Dim blnIncludesSlidingDoorOrExtDoor As Boolean
        Dim oSMGDS As MullHelpers.SubMullGroup
        Dim oSMGDSWID As AWindow
        ' Applies to profiles containing DS, other than UDHDS, or an empty profile. If any unit in
        ' this window's sub-mull group is a sliding or exterior door, the workcenter becomes swing
        ' door transom assembly. Example: a CDS unit sent to radius and direct set above still
        ' returns to swing door if a sliding door shares its mull group.
        If Not strPlannerInputProfile = "UDHDS" And (strPlannerInputProfile.Contains("DS") Or strPlannerInputProfile = "") Then
            If Not strWorkCenterFromTable = "Swing Door Transom Assembly" Then
                blnIncludesSlidingDoorOrExtDoor = False
                oSMGDS = MullHelpers.GetSMGFromWindow(oWindow)
                For Each oSMGDSWID In oSMGDS.WIDs
                    If CC_IsSlidingDoor(oSMGDSWID) Or CC_IsExteriorDoor(oSMGDSWID) Then blnIncludesSlidingDoorOrExtDoor = True
                Next
                If blnIncludesSlidingDoorOrExtDoor Then strWorkCenterFromTable = "Swing Door Transom Assembly"
            End If
        End If
        Return strWorkCenterFromTable
    End Function
    ''' <summary>
    ''' Returns Nothing for units not from an external vendor. Otherwise it returns a destination
    ''' string, which is empty when no rule below applies. The function has no declared return type,
    ''' so it returns Object.
    ''' </summary>
    Private Function GetSpecialOrderUnitRoutingDestination(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal strProductTreeName As String)
        'furniture and MDO only special orders
        If Not CC_IsExternalVendorUnit(oWindow) Then Return Nothing

        Dim strRoutingDestination As String = ""
        Dim blnTopFactoryMull As Boolean = False          'true if there is a factory mull either above or below a window
        Dim blnTop As Boolean = False                   'true if unit  above or below the window, window is in the top of the bay  
        Dim blnBottomFactoryMull As Boolean = False
        Dim blnBottom As Boolean = False
        Dim blnLeftFactoryMull As Boolean = False
        Dim blnLeft As Boolean = False
        Dim blnRightFactoryMull As Boolean = False
        Dim blnRight As Boolean = False
        Dim blnBottomGeoHead As Boolean = False
        Dim blnBottomGeoArch As Boolean = False
        Dim blnTopGeoHead As Boolean = False
        Dim blnTopGeoArch As Boolean = False
        Dim blnRightGeoHead As Boolean = False
        Dim blnRightGeoArch As Boolean = False
        Dim blnLeftGeoHead As Boolean = False
        Dim blnLeftGeoArch As Boolean = False
        Dim blnIsExteriorDoor As Boolean = False

        ' This series, stationary type and non-semicircle shape set the exterior-door flag. That
        ' flag later forces hung final assembly.
        If (oWindow.SeriesName = "Windquest Series") And (oWindow.ProductType = ProductTypes.StationaryUnit) And (oWindow.Shape <> WindowTypes.SemiCircle) Then
            blnIsExteriorDoor = True
        End If

        ' With no mulls in the order the side checks are skipped, so no factory-mull rule can
        ' apply.
        If Common.Mulls.Count = 0 Then
            strRoutingDestination = ""
        ElseIf Common.Mulls.Count > 0 Then
            ' For each side, a factory mull with a first window on that side sets the side's
            ' factory flag and records whether that neighbor is radius-head or geometric. A field
            ' mull sets only the plain side flag. The decision below reads the four factory flags
            ' and only the right-side shape flags.
            If oWindow.BottomMull IsNot Nothing Then
                With oWindow.BottomMull
                    'slidemullType check
                    Select Case .MullType.ToString
                        Case "FactoryMull"
                            ' The count converts to Boolean, so an empty neighbor list is skipped
                            ' and any non-zero count proceeds.
                            If .BottomWindows.Count Then
                                If .BottomWindows(0) IsNot Nothing Then
                                    blnBottomFactoryMull = True
                                    blnBottom = False
                                    If CC_IsRadiusHead(.BottomWindows(0)) Then blnBottomGeoHead = True
                                    If CC_IsGeometric(.BottomWindows(0)) Then blnBottomGeoArch = True
                                End If
                            End If
                        Case "FieldMull"
                            blnBottomFactoryMull = False
                            blnBottom = True
                    End Select
                End With
            End If
            If oWindow.TopMull IsNot Nothing Then
                With oWindow.TopMull
                    'slidemullType check
                    Select Case .MullType.ToString
                        Case "FactoryMull"
                            If .TopWindows.Count Then
                                If .TopWindows(0) IsNot Nothing Then
                                    blnTopFactoryMull = True
                                    blnTop = False
                                    If CC_IsRadiusHead(.TopWindows(0)) Then blnTopGeoHead = True
                                    If CC_IsGeometric(.TopWindows(0)) Then blnTopGeoArch = True
                                End If
                            End If
                        Case "FieldMull"
                            blnTopFactoryMull = False
                            blnTop = True
                    End Select
                End With
            End If
            If oWindow.LeftMull IsNot Nothing Then
                With oWindow.LeftMull
                    'slidemullType check
                    Select Case .MullType.ToString
                        Case "FactoryMull"
                            If .LeftWindows.Count Then
                                If .LeftWindows(0) IsNot Nothing Then
                                    blnLeftFactoryMull = True
                                    blnLeft = False
                                    If CC_IsRadiusHead(.LeftWindows(0)) Then blnLeftGeoHead = True
                                    If CC_IsGeometric(.LeftWindows(0)) Then blnLeftGeoArch = True
                                End If
                            End If
                        Case "FieldMull"
                            blnLeftFactoryMull = False
                            blnLeft = True
                    End Select
                End With
            End If
            If oWindow.RightMull IsNot Nothing Then
                With oWindow.RightMull
                    'slidemullType check
                    Select Case .MullType.ToString
                        Case "FactoryMull"
                            If .RightWindows.Count Then
                                If .RightWindows(0) IsNot Nothing Then
                                    blnRightFactoryMull = True
                                    blnRight = False
                                    If CC_IsRadiusHead(.RightWindows(0)) Then blnRightGeoHead = True
                                    If CC_IsGeometric(.RightWindows(0)) Then blnRightGeoArch = True
                                End If
                            End If
                        Case "FieldMull"
                            blnRightFactoryMull = False
                            blnRight = True
                    End Select
                End With
            End If
        End If

        ' When any side has a factory mull, a radius or geometric unit on the right goes to
        ' specials. Otherwise the production line text is tested in order, and the first substring
        ' found picks the destination. If none is found, the destination stays empty.
        If blnBottomFactoryMull Or blnTopFactoryMull Or blnLeftFactoryMull Or blnRightFactoryMull Then
            If blnRightGeoHead Then
                strRoutingDestination = "Manawa Specials"
            ElseIf blnRightGeoArch Then
                strRoutingDestination = "Manawa Specials"
            Else
                Dim strProdLine As String = GetProductionLine_Wrapping_Vinyl(Common)
                If strProdLine.Contains("Specials Line") Then
                    strRoutingDestination = "Manawa Specials"
                ElseIf strProdLine.Contains("Casement Line") Then
                    strRoutingDestination = "Manawa Csmt Final Asmy"
                ElseIf strProdLine.Contains("Hung Line") Then
                    strRoutingDestination = "Manawa Hung Final Asmy"
                ElseIf strProdLine.Contains("Patio Line") Then
                    strRoutingDestination = "Manawa Patio Final Asmy"
                ElseIf strProdLine.Contains("Teutonic Series") Then
                    strRoutingDestination = "Manawa Teutonic Assembly"
                End If
            End If
        ElseIf blnIsExteriorDoor Then
            strRoutingDestination = "Manawa Hung Final Asmy"
        End If

        'new code for exterior hung doors
        If blnIsExteriorDoor Then
            strRoutingDestination = "Manawa Hung Final Asmy"
        End If

        'new 4/16/2013 Teutonic
        If oWindow.SeriesName = "Teutonic Series" Or oWindow.SeriesName = "Forgent Series" Then strRoutingDestination = "Manawa Teutonic Assembly"

        Return strRoutingDestination
    End Function
    ''' <summary>
    ''' Decides whether a glass BOM assembly belongs to a given glass sub-unit. Windows and
    ''' swinging-door transoms without other shapes match by label, location or sub-unit position.
    ''' Stile-and-rail doors, multi-sliding doors and other shapes match by the ordinal of Glass
    ''' nodes in the BOM.
    ''' </summary>
    Private Function IsGlassSubUnitSameAsAssembly(ByVal oWindow As AWindow, ByVal oGlassSubAssembly As AWindow, ByVal oGlassBOMAssembly As CommonLibrary.MultilevelBom, ByVal iGlassCounter As Integer) As Boolean
        Dim blnIsGlassSubUnit As Boolean = False
        If oGlassSubAssembly.glass.Count = 0 Then Return False
        ' Climbs parent links to the top window, whose product type selects the matching strategy.
        Dim oWindowTopParent As Window = oGlassSubAssembly
        Do Until oWindowTopParent.ParentWindow Is Nothing
            oWindowTopParent = oWindowTopParent.ParentWindow
        Loop
        Dim blnIsOtherShape As Boolean = CC_IsOtherShape(oGlassSubAssembly)
        Dim blnSwingingDoorTransom As Boolean = False
        If oWindowTopParent.ProductType.ToString.Contains("StileAndRailDoor") Then
            If CC_IsSwingingDoorTransom(oWindowTopParent) Then blnSwingingDoorTransom = True
        End If
        Dim strGlassBOMAssemblyLocation As String = ""
        If Not oGlassBOMAssembly.Instructions("Glass Location") Is Nothing Then strGlassBOMAssemblyLocation = oGlassBOMAssembly.Instructions("Glass Location").Value.ToString
        Dim strGlassBOMAssemblyPanelLabel As String = ""
        If Not oGlassBOMAssembly.Instructions("Glass Label") Is Nothing Then strGlassBOMAssemblyPanelLabel = oGlassBOMAssembly.Instructions("Glass Label").Value.ToString
        ' Falls back to the Panel Label instruction when Glass Label is missing or empty.
        If strGlassBOMAssemblyPanelLabel = "" Then strGlassBOMAssemblyPanelLabel = GetInstructionValues(oGlassBOMAssembly.Instructions("Panel Label"))
        ' And binds tighter than Or, so this reads ((not stile-and-rail and not multi-sliding) or
        ' transom) and not other shape.
        If (Not oWindowTopParent.ProductType.ToString.Contains("StileAndRailDoor") And Not oWindowTopParent.ProductType.ToString.Contains("MultiSlidingDoor") Or blnSwingingDoorTransom) And Not blnIsOtherShape Then
            ' A match is either the sub-unit name equal to the label or the location equal to
            ' "Glass " plus the counter. For example, counter 2 matches location "Glass 2".
            If oGlassSubAssembly.SubUnitName = strGlassBOMAssemblyPanelLabel Or strGlassBOMAssemblyLocation = "Glass " & iGlassCounter Then
                blnIsGlassSubUnit = True
            Else
                If strGlassBOMAssemblyPanelLabel.Contains("Glass ") Then
                    Dim intGlassSubAssemblyNumber As Integer = 0
                    ' Gives the sub-unit's 1-based position among the top window's direct
                    ' sub-units, so the third gives 3 and matches a label ending " 3". If the
                    ' sub-unit is not a direct child, the number ends at the child count.
                    For Each oCheckSubUnit As AWindow In oWindowTopParent.SubUnits
                        intGlassSubAssemblyNumber += 1
                        If oCheckSubUnit Is oGlassSubAssembly Then Exit For
                    Next
                    If strGlassBOMAssemblyPanelLabel.EndsWith(" " & intGlassSubAssemblyNumber) Then blnIsGlassSubUnit = True
                End If
            End If
        Else
            ' Counts BOM nodes named Glass depth-first across three levels and records the 1-based
            ' ordinal of the target. Example: a top-level Glass followed by a node with two Glass
            ' children, the target being the second child, gives ordinal 3. A target deeper than
            ' three levels leaves 0.
            Dim intSubAssemblyGlassCount As Integer = 0
            Dim intGlassSubUnitGlassCount As Integer = 0
            For Each oSubUnit As CommonLibrary.MultilevelBom In oWindow.MultiLevelBOM
                If oSubUnit.Name = "Glass" Then
                    intSubAssemblyGlassCount += 1
                    If oSubUnit Is oGlassBOMAssembly Then intGlassSubUnitGlassCount = intSubAssemblyGlassCount
                End If
                For Each oSubUnit2 As CommonLibrary.MultilevelBom In oSubUnit
                    If oSubUnit2.Name = "Glass" Then
                        intSubAssemblyGlassCount += 1
                        If oSubUnit2 Is oGlassBOMAssembly Then intGlassSubUnitGlassCount = intSubAssemblyGlassCount
                    End If
                    For Each oSubunit3 As CommonLibrary.MultilevelBom In oSubUnit2
                        If oSubunit3.Name = "Glass" Then
                            intSubAssemblyGlassCount += 1
                            If oSubunit3 Is oGlassBOMAssembly Then intGlassSubUnitGlassCount = intSubAssemblyGlassCount
                        End If
                    Next
                Next
            Next
            If iGlassCounter = intGlassSubUnitGlassCount Then Return True

        End If
        Return blnIsGlassSubUnit
    End Function
    ''' <summary>
    ''' The source window is added only on an exact name match, while its direct children are added
    ''' on a substring match. Grandchildren are passed back in recursively, so the exact and
    ''' substring rules alternate by depth. Example with "Glass": a child "Glass 1" is added, and a
    ''' grandchild "Glass 1" is not.
    ''' </summary>
    Private Function GetSubUnits(ByVal SourceWindow As Window, ByVal strName As String) As WindowList
        Dim retList As New WindowList
        If SourceWindow.SubUnitName = strName Then retList.Add(SourceWindow)
        Dim subWindow As Window
        Dim subSubWindow As Window
        Dim subSubSubWindow As Window
        For Each subWindow In SourceWindow.SubUnits
            If subWindow.SubUnitName.Contains(strName) Then
                retList.Add(subWindow)
            End If
            For Each subSubWindow In subWindow.SubUnits
                retList.AddRange(GetSubUnits(subSubWindow, strName))
            Next
        Next
        Return retList
    End Function
    ''' <summary>
    ''' Ordinary windows yield direct children whose name contains Glass. Stile-and-rail and
    ''' multi-sliding doors yield door-panel sub-units found at any of five nested levels. The two
    ''' conditions are complements, so exactly one branch runs.
    ''' </summary>
    Private Function GetGlassSubAssemblies(ByVal oWindow As AWindow) As WindowList
        Dim retList As New WindowList
        Dim oSubUnit As Window
        Dim oSecondLevelSubUnit As Window
        Dim oThirdLevelSubUnit As Window
        Dim oFourthLevelSubUnit As Window
        Dim oFifthLevelSubUnit As Window
        If Not oWindow.ProductType.ToString.Contains("StileAndRailDoor") And Not oWindow.ProductType.ToString.Contains("MultiSlidingDoor") Then
            For Each oSubUnit In oWindow.SubUnits
                If oSubUnit.SubUnitName.Contains("Glass") Then retList.Add(oSubUnit)
            Next
        ElseIf oWindow.ProductType.ToString.Contains("StileAndRailDoor") Or oWindow.ProductType.ToString.Contains("MultiSlidingDoor") Then
            ' Panels nested deeper than the fifth level are not collected.
            For Each oSubUnit In oWindow.SubUnits
                If oSubUnit.SubUnitType = SubUnitTypes.DoorPanelUnit Then retList.Add(oSubUnit)
                For Each oSecondLevelSubUnit In oSubUnit.SubUnits
                    If oSecondLevelSubUnit.SubUnitType = SubUnitTypes.DoorPanelUnit Then retList.Add(oSecondLevelSubUnit)
                    For Each oThirdLevelSubUnit In oSecondLevelSubUnit.SubUnits
                        If oThirdLevelSubUnit.SubUnitType = SubUnitTypes.DoorPanelUnit Then retList.Add(oThirdLevelSubUnit)
                        For Each oFourthLevelSubUnit In oThirdLevelSubUnit.SubUnits
                            If oFourthLevelSubUnit.SubUnitType = SubUnitTypes.DoorPanelUnit Then retList.Add(oFourthLevelSubUnit)
                            For Each oFifthLevelSubUnit In oFourthLevelSubUnit.SubUnits
                                If oFifthLevelSubUnit.SubUnitType = SubUnitTypes.DoorPanelUnit Then retList.Add(oFifthLevelSubUnit)
                            Next
                        Next
                    Next
                Next
            Next
        End If
        Return retList
    End Function

End Class
