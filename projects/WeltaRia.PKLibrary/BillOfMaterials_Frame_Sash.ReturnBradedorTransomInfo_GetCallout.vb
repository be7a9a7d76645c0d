' Builds transom part callouts for bill-of-materials output and adds sash assembly instructions
' for transom units. ReturnBradedorTransomInfo_GetCallout reads the unit's configuration answers
' and maps series, frame type, sash material, operation and radius or geometric shape to short
' codes. It joins those codes into one callout and returns whichever piece the caller selects
' through oTransomInfo. Units outside the three named series, or not configured as transoms, get
' an empty string. AddTransomStudioSashAssemblyInstructions climbs from a glass window to its top
' frame window, then writes species/finish, label, OSM size and hinging instructions onto the
' given multilevel BOM assembly.
Imports System.Math
Imports ZALDETIA.Framework
Imports ZALDETIA.Framework.Utilities
Imports TormeVex
Imports TormeVex.Utility_Functions
Imports WeltaRia.VSACommon
Imports WeltaRia.PKCommon
Imports WeltaRia.VSAPKLibrary
Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary
#Region " Public Functions "

#Region " To bom_orderDet and/or PKBom "

#Region " To BomGrid "

    ''' <summary>
    ''' Every call recomputes all codes from the window's current back-end answers and returns one
    ''' piece. For example, a Heritage Series wood transom that is not direct set and not radius
    ''' head, with product tree name "Swinging Door Transom" and operation "Inswing", yields series
    ''' "H", type "W", transom type "D1", material "W" and size "1358", so the full callout is
    ''' "HWD1W1358".
    ''' </summary>
    Public Function ReturnBradedorTransomInfo_GetCallout(ByVal oWindow As AWindow, ByVal oTransomInfo As CommonConstants.MilenixTransomInfo_Code) As String

        ' Stays empty unless the SashSize case fills it, so it doubles as the result for
        ' non-transom units and unmatched info codes.
        Dim sCallout As String = ""
        Dim bIsHeritage As Boolean
        Dim bIsClassic As Boolean
        Dim bIsUltra As Boolean

        ' Series is decided by exact, case-sensitive comparison with the series name, so any other
        ' spelling falls through to an empty result.
        bIsHeritage = oWindow.SeriesName = "Heritage Series"
        bIsClassic = oWindow.SeriesName = "Classic Series"
        bIsUltra = oWindow.SeriesName = "Ultra Series"

        ' The parentheses matter because And binds tighter than Or in Visual Basic; without them a
        ' non-transom Heritage or Classic unit would pass.
        If (bIsHeritage Or bIsClassic Or bIsUltra) And oWindow.ProductConfiguration = ProductConfigurations.Transom Then
            ' All inputs are read from the "Unit" question group, and the string comparisons below
            ' require exact back-end values such as "Wood", "Inswing" or "Yes".
            Dim sModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
            Dim sFrameType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True)
            Dim sTransomMaterial As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True)
            Dim sTransomSwing As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Operation", True)
            ' Clad Profile is treated as a flag: only the exact answer "Yes" sets it, and it
            ' changes the series, type and branch choices below.
            Dim bTransomCladProfile As Boolean = (GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile", True) = "Yes")

            ' Contains means any frame type with "Direct Set" in its name, including "Beveled
            ' Direct Set" and "OGEE Direct Set", takes the direct-set (DS) branches.
            Dim FrameType_IsNotDirectSet As Boolean = Not sFrameType.Contains("Direct Set")
            Dim FrameType_IsDirectSet As Boolean = sFrameType.Contains("Direct Set")
            Dim bIsBeveledDirectSet As Boolean = sFrameType = "Beveled Direct Set"
            Dim bIsCladDirectSet As Boolean = sFrameType = "OGEE Direct Set"

            Dim bIsRadiusHead As Boolean = CC_IsRadiusHead(oWindow)
            Dim bIsGeometric As Boolean = CC_IsGeometric(oWindow)
            ' Only the exact answer "Wide Stiles" adds the second sash size in the Heritage
            ' sliding-door branches.
            Dim bIsWideStile As Boolean = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True) = "Wide Stiles"

            ' The product tree name picks the outer case below; names other than "Swinging Door
            ' Transom" and "Sliding Door Transom" leave the configuration empty and the transom
            ' type at "??".
            Dim sTransomType As String = CustomString("ReturnProductTreeName", Nothing, oWindow)

            Dim bIsTableTop As Boolean = False
            Dim bIsVertSeg As Boolean = False
            Dim bIsHalfCircle As Boolean = False
            Dim bIsRightAngle As Boolean = False

            Dim sFullCallout As String = ""

            Dim sTransomConfigurationType As String = ""
            Dim sTransomType_Abbr As String = ""
            Dim sSlidingDoor As String = ""

            Dim Series_Abbr As String = ""
            Dim Type_Abbr As String = ""
            Dim Material_Abbr As String = ""
            Dim sSashSize_Abbr As String = ""
            Dim sSashSize1_Abbr As String = ""

            ' Classic is tested before the clad-profile flag, but both give "C", so a Heritage or
            ' Ultra unit with a clad profile also reports series "C".
            If bIsClassic Or bTransomCladProfile Then
                Series_Abbr = "C"
            ElseIf bIsHeritage Then
                Series_Abbr = "H"
            ElseIf bIsUltra Then
                Series_Abbr = "U"
            End If

            'TYPE 
            If bIsVertSeg Then
                Type_Abbr = "V"
            ElseIf bTransomCladProfile Then
                ' Clad profile ranks above the series checks, so a clad-profile unit of any series
                ' gets type "P".
                Type_Abbr = "P"
            ElseIf bIsHeritage Then
                Type_Abbr = "W"
            ElseIf bIsUltra Or (bIsClassic And bIsRadiusHead) Then
                ' This test comes before plain Classic, so a radius-head Classic gets "E" like
                ' Ultra and never "R".
                Type_Abbr = "E"
            ElseIf bIsClassic Then
                Type_Abbr = "R"
            End If

            'TRANSOM TYPE
            sTransomType_Abbr = "??"

            ' A direct-set frame overrides the sash material and gives "D". The size assignments
            ' below are gated on "W", "R" or "E", so a direct-set unit never gets a sash size, and
            ' an unlisted material leaves both material and size empty.
            If FrameType_IsDirectSet Then
                Material_Abbr = "D"
            ElseIf sTransomMaterial = "Wood" Then
                Material_Abbr = "W"
            ElseIf sTransomMaterial = "Clad" Then
                Material_Abbr = "R"
            ElseIf sTransomMaterial = "Extruded" Then
                Material_Abbr = "E"
            End If

            If bIsHalfCircle Then
                sTransomType_Abbr = "B1"
                If FrameType_IsNotDirectSet Then
                    sTransomConfigurationType = "WBLSS"
                    If bIsRadiusHead Then
                        If Material_Abbr = "W" Then sSashSize_Abbr = "1858"
                    Else
                        If Material_Abbr = "W" Then sSashSize_Abbr = "1358"
                    End If
                Else 'DS
                    sTransomConfigurationType = "WBLDS"
                End If
            Else
                ' In every inner branch the size is set only when the material matches the listed
                ' code; other materials keep the transom type and configuration but leave the size
                ' empty, so the callout ends at the material letter.
                Select Case sTransomType
                    Case Is = "Swinging Door Transom"
                        ' An operation other than "Inswing" or "Outswing" assigns nothing, leaving
                        ' transom type "??" and an empty configuration and size.
                        Select Case sTransomSwing

                            Case Is = "Inswing"
                                ' Classic is tested before the clad-profile flag, so a Classic
                                ' unit with a clad profile follows the Classic codes; the
                                ' clad-profile branch serves only Heritage and Ultra units.
                                If bIsClassic Then
                                    If FrameType_IsNotDirectSet Then
                                        If bIsRadiusHead Then
                                            sTransomConfigurationType = "CRDH134SS"
                                            sTransomType_Abbr = "D7"
                                            If Material_Abbr = "E" Then sSashSize_Abbr = "1642"
                                        Else
                                            sTransomConfigurationType = "CDH134"
                                            sTransomType_Abbr = "D3"
                                            ' Clad and wood sashes share size "1358" here; an
                                            ' extruded sash gets no size on this path.
                                            If Material_Abbr = "R" Then sSashSize_Abbr = "1358"
                                            If Material_Abbr = "W" Then sSashSize_Abbr = "1358"
                                        End If
                                    Else 'DS
                                        If bIsRadiusHead Then
                                            sTransomConfigurationType = "CRDHDS"
                                            sTransomType_Abbr = "D7"
                                        Else
                                            sTransomConfigurationType = "CDHDS"
                                            sTransomType_Abbr = "D3"
                                        End If
                                    End If

                                ElseIf bTransomCladProfile Then
                                    ' Clad-profile inswing uses "D9" for radius head but falls
                                    ' back to the same "CDH134"/"D3" codes as Classic otherwise.
                                    If FrameType_IsNotDirectSet Then
                                        If bIsRadiusHead Then
                                            sTransomConfigurationType = "CP134SS"
                                            sTransomType_Abbr = "D9"
                                            If Material_Abbr = "W" Then sSashSize_Abbr = "1858"
                                        Else
                                            sTransomConfigurationType = "CDH134"
                                            sTransomType_Abbr = "D3"
                                            If Material_Abbr = "W" Then sSashSize_Abbr = "1358"
                                        End If
                                    Else 'DS
                                        If bIsRadiusHead Then
                                            sTransomConfigurationType = "CPDHDS"
                                            sTransomType_Abbr = "D9"
                                        Else
                                            sTransomConfigurationType = "CDHDS"
                                            sTransomType_Abbr = "D3"
                                        End If
                                    End If

                                ElseIf bIsHeritage Then
                                    ' A Heritage radius head uses transom type "T1" with size
                                    ' "1858"; the square-top case uses "D1" with "1358", both only
                                    ' for wood.
                                    If FrameType_IsNotDirectSet Then
                                        If bIsRightAngle Then
                                            sTransomConfigurationType = "N/A"
                                            sTransomType_Abbr = "D1"
                                            If Material_Abbr = "W" Then sSashSize_Abbr = "1841"
                                        Else
                                            If bIsRadiusHead Then
                                                sTransomConfigurationType = "W134SS"
                                                sTransomType_Abbr = "T1"
                                                If Material_Abbr = "W" Then sSashSize_Abbr = "1858"
                                            Else
                                                sTransomConfigurationType = "WDH134"
                                                sTransomType_Abbr = "D1"
                                                If Material_Abbr = "W" Then sSashSize_Abbr = "1358"
                                            End If
                                        End If
                                    Else 'DS
                                        sTransomConfigurationType = "WDHDS"
                                        sTransomType_Abbr = "T1"
                                    End If

                                ElseIf bIsUltra Then
                                    ' For Ultra non-direct-set inswing, the transom type is "S2"
                                    ' whatever the shape; only the configuration and the extruded
                                    ' size vary with radius head.
                                    If FrameType_IsNotDirectSet Then
                                        sTransomType_Abbr = "S2"
                                        If bIsRightAngle Then
                                            sTransomConfigurationType = "UID134"
                                            If Material_Abbr = "W" Then sSashSize_Abbr = "1841"
                                        ElseIf bIsRadiusHead Then
                                            sTransomConfigurationType = "URID134"
                                            If Material_Abbr = "E" Then sSashSize_Abbr = "1636"
                                        Else
                                            sTransomConfigurationType = "UID134"
                                            If Material_Abbr = "E" Then sSashSize_Abbr = "1612"
                                        End If
                                    Else 'DS
                                        ' Direct-set Ultra inswing switches to transom type "D5"
                                        ' and gets no size, since the material is already "D".
                                        sTransomConfigurationType = "UDHDS"
                                        sTransomType_Abbr = "D5"
                                    End If
                                End If

                            ' Outswing mirrors the inswing structure; Classic radius head gives
                            ' the same codes for both swings, and only the square-top codes
                            ' differ.
                            Case Is = "Outswing"
                                If bIsClassic Then
                                    If FrameType_IsNotDirectSet Then
                                        If bIsRadiusHead Then
                                            sTransomConfigurationType = "CRDH134SS"
                                            sTransomType_Abbr = "D7"
                                            If Material_Abbr = "E" Then sSashSize_Abbr = "1642"
                                        Else
                                            sTransomConfigurationType = "CMDSS"
                                            sTransomType_Abbr = "C5"
                                            If Material_Abbr = "R" Then sSashSize_Abbr = "1358"
                                            If Material_Abbr = "W" Then sSashSize_Abbr = "1358"
                                        End If
                                    Else 'DS
                                        If bIsRadiusHead Then
                                            sTransomConfigurationType = "CRDHDS"
                                            sTransomType_Abbr = "D7"
                                        Else
                                            sTransomConfigurationType = "CCDS"
                                            sTransomType_Abbr = "C5"
                                        End If
                                    End If
                                ElseIf bTransomCladProfile Then
                                    ' Clad-profile outswing keeps "CPMDSS"/"C10" for both shapes;
                                    ' radius head only changes the wood size from "1358" to
                                    ' "1858".
                                    If FrameType_IsNotDirectSet Then
                                        sTransomConfigurationType = "CPMDSS"
                                        sTransomType_Abbr = "C10"
                                        If bIsRadiusHead Then
                                            If Material_Abbr = "W" Then sSashSize_Abbr = "1858"
                                        Else
                                            If Material_Abbr = "W" Then sSashSize_Abbr = "1358"
                                        End If
                                    Else 'DS
                                        sTransomConfigurationType = "CPWCDS"
                                        sTransomType_Abbr = "C10"
                                    End If
                                ElseIf bIsHeritage Then
                                    If FrameType_IsNotDirectSet Then
                                        If bIsRightAngle Then
                                            sTransomConfigurationType = "N/A"
                                            sTransomType_Abbr = "C2"
                                            If Material_Abbr = "W" Then sSashSize_Abbr = "1841"
                                        Else
                                            ' Heritage outswing uses "C2" for every non-direct-set
                                            ' shape, with the wood size chosen by radius head.
                                            sTransomConfigurationType = "WMDSS"
                                            sTransomType_Abbr = "C2"
                                            If bIsRadiusHead Then
                                                If Material_Abbr = "W" Then sSashSize_Abbr = "1858"
                                            Else
                                                If Material_Abbr = "W" Then sSashSize_Abbr = "1358"
                                            End If
                                        End If
                                    Else 'DS
                                        sTransomConfigurationType = "WCDS"
                                        sTransomType_Abbr = "C2"
                                    End If
                                ElseIf bIsUltra Then
                                    If FrameType_IsNotDirectSet Then
                                        If bIsRightAngle Then
                                            sTransomConfigurationType = "N/A"
                                            sTransomType_Abbr = "C7"
                                            If Material_Abbr = "W" Then sSashSize_Abbr = "1841"
                                        ElseIf bIsRadiusHead Then
                                            sTransomConfigurationType = "URCSS706"
                                            sTransomType_Abbr = "C9"
                                            If Material_Abbr = "E" Then sSashSize_Abbr = "1071-1070"
                                            If Material_Abbr = "E" Then sSashSize1_Abbr = "1071"
                                            sTransomConfigurationType = "URMDSS"
                                            sTransomType_Abbr = "C7"
                                            If Material_Abbr = "E" Then sSashSize_Abbr = "1636"
                                            sSashSize1_Abbr = ""
                                        Else
                                            sTransomConfigurationType = "UCSS706"
                                            sTransomType_Abbr = "C8"
                                            If Material_Abbr = "E" Then sSashSize_Abbr = "1070"
                                            If Material_Abbr = "E" Then sSashSize1_Abbr = "1071"
                                            sTransomConfigurationType = "UMDSS"
                                            sSashSize1_Abbr = ""
                                            sTransomType_Abbr = "C7"
                                            If Material_Abbr = "E" Then sSashSize_Abbr = "1612"
                                            If Material_Abbr = "R" Then sSashSize_Abbr = "1358"
                                            If Material_Abbr = "W" Then sSashSize_Abbr = "1358"
                                        End If
                                    Else 'DS
                                        sTransomConfigurationType = "UCDS706"
                                        sTransomType_Abbr = "C6"
                                    End If
                                End If

                        End Select
                    ' Sliding-door transoms are not split by operation. sSlidingDoor is set in
                    ' some branches here, but the radius and geometric checks after this Select
                    ' can replace it.
                    Case Is = "Sliding Door Transom"
                        If bIsClassic Then
                            If FrameType_IsNotDirectSet Then
                                If bIsRadiusHead Then
                                    sTransomConfigurationType = "C134SS-107"
                                    sTransomType_Abbr = "D7"
                                    If Material_Abbr = "E" Then sSashSize_Abbr = "1642"
                                Else
                                    ' Square-top Classic sliding door uses size "1700" for both
                                    ' clad and wood, unlike the "1358" of the swinging-door paths.
                                    sTransomConfigurationType = "CSPSS"
                                    sSlidingDoor = "Exterior Door Assembly"
                                    sTransomType_Abbr = "C5"
                                    If Material_Abbr = "R" Then sSashSize_Abbr = "1700"
                                    If Material_Abbr = "W" Then sSashSize_Abbr = "1700"
                                End If
                            Else    'DS
                                If bIsRadiusHead Then
                                    sTransomConfigurationType = "CRDHDS"
                                    sTransomType_Abbr = "D7"
                                Else
                                    sTransomConfigurationType = "CDHDS"
                                    sSlidingDoor = "Direct Set Assembly"
                                    sTransomType_Abbr = "D3"
                                End If
                            End If

                        ElseIf bTransomCladProfile Then
                            If FrameType_IsNotDirectSet Then
                                sTransomConfigurationType = "CP134SS"
                                sSlidingDoor = "Direct Set Assembly"
                                sTransomType_Abbr = "D9"
                                If Material_Abbr = "W" Then sSashSize_Abbr = "1858"
                            Else 'DS
                                sTransomConfigurationType = "CPDHDS"
                                sSlidingDoor = "Direct Set Assembly"
                                sTransomType_Abbr = "D9"
                            End If

                        ElseIf bIsHeritage Then
                            If FrameType_IsNotDirectSet Then
                                If bIsRadiusHead Then
                                    sTransomConfigurationType = "W134SS"
                                    sTransomType_Abbr = "T1"
                                    If Material_Abbr = "W" Then sSashSize_Abbr = "1858"
                                    ' A wood Wide Stiles radius head adds a second size, giving
                                    ' for example "HWT1W1858/1609" as the full callout.
                                    If (bIsWideStile) And (Material_Abbr = "W") Then sSashSize1_Abbr = "1609"
                                Else
                                    sTransomConfigurationType = "WSPSS"
                                    sSlidingDoor = "Exterior Door Assembly"
                                    sTransomType_Abbr = "C2"
                                    If Material_Abbr = "W" Then sSashSize_Abbr = "1700"
                                    ' A wood Wide Stiles square-top unit gives "HWC2W1700/1714":
                                    ' series H, type W, transom type C2, material W, size 1700,
                                    ' then "/1714".
                                    If (bIsWideStile) And (Material_Abbr = "W") Then sSashSize1_Abbr = "1714"
                                End If
                            Else 'DS
                                sTransomConfigurationType = "WDHDS"
                                sSlidingDoor = "Direct Set Assembly"
                                sTransomType_Abbr = "T1"
                            End If

                        ElseIf bIsUltra Then
                            If FrameType_IsNotDirectSet Then
                                If bIsRadiusHead Then
                                    sTransomConfigurationType = "URSPSS"
                                    sTransomType_Abbr = "C7"
                                    ' Radius-head Ultra sliding door uses extruded size "1637",
                                    ' distinct from the "1636" used in the swinging-door
                                    ' radius-head paths.
                                    If Material_Abbr = "E" Then sSashSize_Abbr = "1637"
                                Else
                                    sTransomConfigurationType = "USPSS"
                                    sSlidingDoor = "Exterior Door Assembly"
                                    sTransomType_Abbr = "C7"
                                    ' Each material gets its own size here: extruded "1612", and
                                    ' clad or wood "1700".
                                    If Material_Abbr = "E" Then sSashSize_Abbr = "1612"
                                    If Material_Abbr = "R" Then sSashSize_Abbr = "1700"
                                    If Material_Abbr = "W" Then sSashSize_Abbr = "1700"
                                End If
                            Else 'DS
                                sTransomConfigurationType = "UCDS706"
                                sSlidingDoor = "Direct Set Assembly"
                                sTransomType_Abbr = "C6"
                            End If
                        End If
                End Select

                ' This runs after both transom types, so radius head always reports "Radius
                ' Assembly" and geometric "Direct Set Assembly", replacing any branch value;
                ' radius head is checked first when both are true.
                If bIsRadiusHead Then
                    sSlidingDoor = "Radius Assembly"
                ElseIf bIsGeometric Then
                    sSlidingDoor = "Direct Set Assembly"
                End If
            End If

            ' Upper bound 4 gives five elements, one per callout part, in the order series, type,
            ' transom type, material, size.
            Dim aryCalloutSashInfo(4) As String

            aryCalloutSashInfo(0) = Series_Abbr
            aryCalloutSashInfo(1) = Type_Abbr
            aryCalloutSashInfo(2) = sTransomType_Abbr
            aryCalloutSashInfo(3) = Material_Abbr
            aryCalloutSashInfo(4) = sSashSize_Abbr

            ' Empty parts add nothing to the join, so a unit with no size still yields e.g.
            ' "HWD1W".
            sFullCallout = String.Concat(aryCalloutSashInfo)

            ' The second size is appended after a slash only when both sizes are present and
            ' different; a lone second size with no first size is dropped.
            If sSashSize1_Abbr <> "" And sSashSize_Abbr <> "" And sSashSize1_Abbr <> sSashSize_Abbr Then
                sFullCallout = String.Concat(sFullCallout, "/", sSashSize1_Abbr)
            End If

            ' Only the requested piece is returned, even though every piece was computed.
            Select Case oTransomInfo
                Case CommonConstants.MilenixTransomInfo_Code.FullCallout : Return sFullCallout
                Case CommonConstants.MilenixTransomInfo_Code.Series : Return Series_Abbr
                Case CommonConstants.MilenixTransomInfo_Code.Type : Return Type_Abbr
                Case CommonConstants.MilenixTransomInfo_Code.TransomType : Return sTransomType_Abbr
                Case CommonConstants.MilenixTransomInfo_Code.Material : Return Material_Abbr
                Case CommonConstants.MilenixTransomInfo_Code.SashSize
                    sCallout = sSashSize_Abbr
                    ' Same rule as the full callout, so the SashSize result always equals the size
                    ' tail of the full callout.
                    If sSashSize1_Abbr <> "" And sSashSize_Abbr <> "" And sSashSize1_Abbr <> sSashSize_Abbr Then
                        sCallout = String.Concat(sCallout, "/", sSashSize1_Abbr)
                    End If
                    Return sCallout
                Case CommonConstants.MilenixTransomInfo_Code.TransomConfigurationType : Return sTransomConfigurationType
                Case CommonConstants.MilenixTransomInfo_Code.SlidingDoor : Return sSlidingDoor
            End Select
        End If

        ' Reached for non-transom units, series outside the three named ones, or an info code not
        ' listed above, and then returns the empty string.
        Return sCallout

    End Function

#End Region

#End Region

#End Region

#Region " Private Functions "

    ''' <summary>
    ''' Records species/finish, a numbered label, the sash OSM width and height, and hinging on
    ''' oAssembly for one transom sash; sizes come from the top frame window, not from the glass
    ''' window passed in.
    ''' </summary>
    Private Sub AddTransomStudioSashAssemblyInstructions(ByVal oGlass As AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal iSashNumber As Integer)

        'reset to parent of "flex niche" sub unit
        Dim oTheFrameWindow As AWindow = oGlass
        ' Climbs ParentWindow until a window with an empty SubUnitName is found. If oGlass already
        ' has none, the loop does not run. The parent chain must reach such a window before it
        ' runs out.
        Do Until (oTheFrameWindow.SubUnitName = "")
            oTheFrameWindow = oTheFrameWindow.ParentWindow
        Loop

        ' Species and finish are taken from the glass window itself, before the frame-level size
        ' instructions.
        AddSpeciesFinishAssemblyInstructions_WindowSash(oGlass, oAssembly)

        'Sash Label
        AddNewAssembyInstruction(oAssembly, "Sash Label", "Sash " & iSashNumber)

        ' Both sizes are computed by named custom calculations against the frame window and its
        ' ParentCommon, and are stored as Single before being written as instruction values.
        Dim iSash_OSMWidth As Single = CustomValue("CalculateSashOSMWidth", oTheFrameWindow.ParentCommon, oTheFrameWindow)
        Dim iSash_OSMHeight As Single = CustomValue("CalculateSashOSMHeight", oTheFrameWindow.ParentCommon, oTheFrameWindow)

        AddNewAssembyInstruction(oAssembly, "Sash OSM Width", iSash_OSMWidth)
        AddNewAssembyInstruction(oAssembly, "Sash OSM Height", iSash_OSMHeight)
        ' Hinging is written as the fixed value "Stat" for every transom sash; the label uses the
        ' caller's number, so iSashNumber 2 gives "Sash 2".
        AddNewAssembyInstruction(oAssembly, "Sash Hinging", "Stat")

    End Sub
#End Region

End Class
