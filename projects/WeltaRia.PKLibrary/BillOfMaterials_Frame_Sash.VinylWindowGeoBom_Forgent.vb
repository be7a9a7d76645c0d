' Builds the bill of materials for one vinyl window by walking its assembly list and handing each
' Frame, Sash or Panel assembly to a part builder chosen from the window's product name and a 2.0
' product flag. Every builder receives the same window, its own assembly and one shared array of
' component segments that is fetched once before the loop. Two helpers return a CompSettings
' record of per-side offsets (the O fields) and thicknesses (the T fields), keyed by part
' description, with every shape construction type set to rectangular. A third helper adds up
' per-part weight instructions into one assembly instruction.
Option Strict Off
Option Explicit On

Imports System.Math
Imports TormeVex
Imports WeltaRia

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Wraps the single window in a one-element array so that the segment lookup, which takes a
    ''' WindowList, can run on this window alone.
    ''' </summary>
    Public Sub VinylWindowGeoBom_Forgent(ByRef oWindow As AWindow)

        Dim oParts As MultilevelBom
        Dim boolIsDevServer As Boolean
        Dim AWindows(0) As AWindow
        AWindows(0) = oWindow

        ' Only a window with an empty SubUnitName goes on to build parts; any window that names a
        ' sub-unit returns here with nothing added.
        If oWindow.SubUnitName <> "" Then Exit Sub

        boolIsDevServer = CC_IsUserOnDevServer(oWindow)
        'Get our CompSegments we need
        Dim oCompSegs() As CompSegment
        ' Segments are fetched once and shared by every builder call in the loop, so all
        ' assemblies of the window work from the same set.
        oCompSegs = GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(AWindows), False, False, True)
        Dim strWindowType As String
        ' The product name drives both Select blocks below. A name that no Case lists, for example
        ' "Swinging Door", matches nothing, and that assembly gets no parts.
        strWindowType = CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim is2_0Product As Boolean = False
        ' The 2.0 flag only changes the double hung and sliding window builders. Casement, direct
        ' set and patio door assemblies use the same builder either way.
        If CC_IsForgent2_0(oWindow) Then
            is2_0Product = True
        End If

        'Don't continue if we don't have any segments.
        If Not oCompSegs Is Nothing Then
            ' DirectCast needs the runtime object to actually be a Window; any other AWindow type
            ' throws InvalidCastException here instead of being converted.
            For Each oParts In CreateMLBList(DirectCast(oWindow, Window)) 'loop for assemblies
                Select Case oParts.Name
                    Case "Frame"
                        Select Case strWindowType
                            Case "Casement", "Awnings", "Casement/Awning Picture Sash Set" 'sash at element level
                                Me.CreateBOMParts_Forgent_CasementAwning_Frame(oWindow, oParts, oCompSegs)
                            Case "Double Hung", "Double Hung Studio Sash Set" 'the item type is the same for all different window types to include double-hungs, transoms.
                                If is2_0Product Then
                                    Me.CreateBOMParts_Forgent_DoubleHungWindow2_Frame(oWindow, oParts, oCompSegs)
                                Else
                                    Me.CreateBOMParts_Forgent_DoubleHungWindow_Frame(oWindow, oParts, oCompSegs)
                                End If
                            Case "Sliding Window", "Triple Sliding Window"
                                If is2_0Product Then
                                    Me.CreateBOMParts_Forgent_SlidingWindow2_Frame(oWindow, oParts, oCompSegs)
                                Else
                                    Me.CreateBOMParts_Forgent_SlidingWindow_Frame(oWindow, oParts, oCompSegs)
                                End If
                            ' Both direct set products share one frame builder. They have no entry
                            ' in the sash Select below, so any sash assemblies they have add
                            ' nothing.
                            Case "Double Hung Direct Set", "Casement/Awning Direct Set"
                                Me.CreateBOMParts_Forgent_DirectSetFrame(oWindow, oParts, oCompSegs)
                            ' Patio door frames are split by panel count: two, three and four
                            ' panel doors use one builder, while single doors and sliding door
                            ' transoms use another.
                            Case "DoubleSlidingDoor", "TripleSlidingDoor", "QuadSlidingDoor"
                                Me.CreateBOMParts_Forgent_Teutonic_SlidingPatio_Frame(oWindow, oParts, oCompSegs)
                            Case "SingleSlidingDoor", "Sliding Door Transom"
                                Me.CreateBOMParts_Forgent_Teutonic_SingleSlidingPatio_Transom_Frame(oWindow, oParts, oCompSegs)
                        End Select
                    ' Only these eight sash assembly names are routed. A sash assembly on a patio
                    ' door or direct set product name matches no inner Case and builds nothing.
                    Case "Sash", "Sash - Left", "Sash - Right", "Sash - Center", "Sash - Center/Left", "Sash - Center/Right", "Sash - Top", "Sash - Bottom"
                        Select Case strWindowType
                            Case "Casement", "Awnings", "Casement/Awning Picture Sash Set" 'sash at element level
                                Me.CreateBOMParts_Forgent_CasementAwning_Sash(oWindow, oParts, oCompSegs)
                            Case "Double Hung", "Double Hung Studio Sash Set" 'the item type is the same for all different window types to include double-hungs, transoms.
                                If is2_0Product Then
                                    Me.CreateBOMParts_Forgent_DoubleHungWindow2_Sash(oWindow, oParts, oCompSegs)
                                Else
                                    Me.CreateBOMParts_Forgent_DoubleHungWindow_Sash(oWindow, oParts, oCompSegs)
                                End If
                            Case "Sliding Window", "Triple Sliding Window"
                                If is2_0Product Then
                                    Me.CreateBOMParts_Forgent_SlidingWindow2_Sash(oWindow, oParts, oCompSegs)
                                Else
                                    Me.CreateBOMParts_Forgent_SlidingWindow_Sash(oWindow, oParts, oCompSegs)
                                End If
                        End Select
                    ' Panel assemblies always go to the patio sash builder, whatever the product
                    ' name or the 2.0 flag.
                    Case "Panel 1", "Panel 2", "Panel 3", "Panel 4"
                        Me.CreateBOMParts_Forgent_Teutonic_SlidingPatio_Sash(oWindow, oParts, oCompSegs)
                End Select
            Next oParts 'end loop for assemblies
        End If

    End Sub

    ''' <summary>
    ''' Returns offsets and thicknesses for one frame-level part of a patio door. The result depends
    ''' on the part description, the door sill answer and how the window is mulled on each axis.
    ''' </summary>
    Private Function VinylGetCompSettings_Frame_Teutonic(ByRef oWindow As AWindow, ByVal strAssemblyDescription As String, ByVal strPartDescription As String) As CompSettings

        Dim boolAtEnd_Left As Boolean
        Dim boolAtEnd_Right As Boolean
        Dim boolAtEnd_Top As Boolean
        Dim boolAtEnd_Bottom As Boolean
        Dim boolAllClosed_SideToSide As Boolean
        Dim boolAllClosed_TopToBottom As Boolean
        Dim oResult As CompSettings = Nothing
        Dim strSillType As String
        Dim strNailFin As String
        Dim strWindowType As String
        Dim boolIsRadiusHead As Boolean

        strWindowType = CustomString("ReturnWindowProductName")
        strNailFin = GetQuestionCurrentBackEndValue(oWindow.Parent, "Performance", "Performance", True)
        boolIsRadiusHead = CC_IsRadiusHead(oWindow)
        ' The sill type comes from the wrapping's "Casing-Jambs-Trim" group. It is used by the
        ' Frame branch (aluminum sill) and the Astragal branch ("Frame all 4 Sides").
        strSillType = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)

        boolAllClosed_SideToSide = False
        boolAllClosed_TopToBottom = False
        boolAtEnd_Left = False
        boolAtEnd_Right = False
        boolAtEnd_Top = False
        boolAtEnd_Bottom = False
        ' An axis counts as closed only when neither of its two sides has any mull. Such an axis
        ' takes the largest screen channel inset below.
        If oWindow.LeftMulls.Count = 0 And oWindow.RightMulls.Count = 0 Then boolAllClosed_SideToSide = True
        If oWindow.TopMulls.Count = 0 And oWindow.BottomMulls.Count = 0 Then boolAllClosed_TopToBottom = True
        'see if we're at the ends
        If oWindow.LeftMulls.Count > 0 And oWindow.RightMulls.Count = 0 Then 'you can control conditional values by product type here. These are two different sides, so may be separate.
            'you could also control by nail fin -  "If boolisnailfin Then" move on to load this value if product type meets condition
            If oWindow.LeftMulls(0).MullType = WeltaRia.MullTypes.PHD_MTSide Then boolAtEnd_Left = True
        ElseIf oWindow.RightMulls.Count > 0 And oWindow.LeftMulls.Count = 0 Then
            If oWindow.RightMulls(0).MullType = WeltaRia.MullTypes.PHD_MTSide Then boolAtEnd_Left = True
        End If
        If oWindow.TopMulls.Count > 0 And oWindow.BottomMulls.Count = 0 Then
            If oWindow.TopMulls(0).MullType = WeltaRia.MullTypes.PHD_MTSide Then boolAtEnd_Top = True
        ElseIf oWindow.BottomMulls.Count > 0 And oWindow.TopMulls.Count = 0 Then
            If oWindow.BottomMulls(0).MullType = WeltaRia.MullTypes.PHD_MTSide Then boolAtEnd_Top = True
        End If
        ' When both sides are mulled, the Right/Bottom flag is set only if the first mull on each
        ' side is PHD_MTSide.
        If oWindow.LeftMulls.Count > 0 And oWindow.RightMulls.Count > 0 Then
            If oWindow.LeftMulls(0).MullType = MullTypes.PHD_MTSide And oWindow.RightMulls(0).MullType = MullTypes.PHD_MTSide Then boolAtEnd_Right = True
        End If
        If oWindow.TopMulls.Count > 0 And oWindow.BottomMulls.Count > 0 Then
            If oWindow.TopMulls(0).MullType = MullTypes.PHD_MTSide And oWindow.BottomMulls(0).MullType = MullTypes.PHD_MTSide Then boolAtEnd_Bottom = True
        End If


        If strPartDescription = "Frame" Then

            ' Plain frame: no offset and a thickness of 0.125 on all four sides.
            oResult.HeadO = 0
            oResult.LeftSideO = 0
            oResult.RightSideO = 0
            oResult.SillO = 0
            oResult.HeadT = 0.125
            oResult.LeftSideT = 0.125
            oResult.RightSideT = 0.125
            oResult.SillT = 0.125

            ' For a thermally broken aluminum sill on a swinging or entrance door, only the sill
            ' thickness drops to 0. Head and both sides keep 0.125.
            If strSillType = "Thermally Broken Aluminum Sill" And (strWindowType = "Swinging Door" Or strWindowType = "Entrance Door") Then oResult.SillT = 0

        ElseIf strPartDescription = "Frame Reinforcement" Then

            ' The reinforcement is inset 2.75 on every side and has zero thickness.
            oResult.HeadO = -2.75
            oResult.LeftSideO = -2.75
            oResult.RightSideO = -2.75
            oResult.SillO = -2.75
            oResult.HeadT = 0
            oResult.LeftSideT = 0
            oResult.RightSideT = 0
            oResult.SillT = 0

        ElseIf strPartDescription = "Frame Screen Channel" Then 'screen stop

            ' Order matters: closed wins over an end. For example, one side-type mull on the left
            ' only gives -1.913249 on both sides. Side-type mulls on both left and right give
            ' -1.42145. If mulls exist but none is PHD_MTSide, no branch runs and the side offsets
            ' are never assigned here.
            If boolAllClosed_SideToSide Then 'if every side is open
                oResult.LeftSideO = -2.406118
                oResult.RightSideO = -2.406118
            ElseIf boolAtEnd_Left Then
                oResult.LeftSideO = -1.913249
                oResult.RightSideO = -1.913249
            ElseIf boolAtEnd_Right Then
                oResult.LeftSideO = -1.42145
                oResult.RightSideO = -1.42145
            End If

            ' The head and sill follow the same precedence on the vertical axis, using the Top and
            ' Bottom flags.
            If boolAllClosed_TopToBottom Then 'if every side is open
                oResult.HeadO = -2.406118
                oResult.SillO = -2.406118
            ElseIf boolAtEnd_Top Then
                oResult.HeadO = -1.913249
                oResult.SillO = -1.913249
            ElseIf boolAtEnd_Bottom Then
                oResult.HeadO = -1.42145
                oResult.SillO = -1.42145
            End If

            oResult.HeadT = 0
            oResult.LeftSideT = 0
            oResult.RightSideT = 0
            oResult.SillT = 0

        ElseIf strPartDescription = "Astragal" Then 'half moons

            ' The default astragal head and sill offset is -2.225117. A "Frame all 4 Sides" sill
            ' replaces both with -2.913531, and the sides stay at 0.
            oResult.HeadO = -2.225117 'add in a different distance for grids windows
            oResult.SillO = -2.225117

            If strSillType = "Frame all 4 Sides" Then

                oResult.HeadO = -2.913531 'add in a different distance for grids windows
                oResult.SillO = -2.913531

            End If

            oResult.LeftSideO = 0
            oResult.RightSideO = 0
            oResult.HeadT = 0
            oResult.LeftSideT = 0
            oResult.RightSideT = 0
            oResult.SillT = 0

        ElseIf strPartDescription = "Kick Panel Insert" Then 'Cove

            ' The kick panel insert, bottom sweep and kick panel rebar differ only in their side
            ' offsets (-5.421875, -1.578125 and -7.94375). Each has zero head and sill offsets and
            ' zero thickness.
            oResult.HeadO = 0
            oResult.LeftSideO = -5.421875
            oResult.RightSideO = -5.421875
            oResult.SillO = 0
            oResult.HeadT = 0
            oResult.LeftSideT = 0
            oResult.RightSideT = 0
            oResult.SillT = 0

        ElseIf strPartDescription = "Bottom Sweep" Then 'Cove

            oResult.HeadO = 0
            oResult.LeftSideO = -1.578125
            oResult.RightSideO = -1.578125
            oResult.SillO = 0
            oResult.HeadT = 0
            oResult.LeftSideT = 0
            oResult.RightSideT = 0
            oResult.SillT = 0

        ElseIf strPartDescription = "Kick Panel Rebar" Then 'Cove

            oResult.HeadO = 0
            oResult.LeftSideO = -7.94375
            oResult.RightSideO = -7.94375
            oResult.SillO = 0
            oResult.HeadT = 0
            oResult.LeftSideT = 0
            oResult.RightSideT = 0
            oResult.SillT = 0

        End If

        ' Every construction type is set to rectangular after whichever branch ran, including for
        ' descriptions that matched no branch.
        oResult.RectHead = ConstructionType.PHD_Rect
        oResult.RectSill = ConstructionType.PHD_Rect
        oResult.RadExtEyeSide = ConstructionType.PHD_Rect
        oResult.RadEyeSill = ConstructionType.PHD_Rect
        oResult.RadQEyeTSide = ConstructionType.PHD_Rect
        oResult.RadGothicHead = ConstructionType.PHD_Rect
        oResult.PolyTrapSSide = ConstructionType.PHD_Rect
        oResult.PolyTrapTSide = ConstructionType.PHD_Rect
        oResult.PolyClipHead = ConstructionType.PHD_Rect
        oResult.PolyPointHead = ConstructionType.PHD_Rect
        oResult.PolyPointSill = ConstructionType.PHD_Rect
        Return oResult

    End Function

    ''' <summary>
    ''' Adds up the "Total Part Weight" instruction over every part in the assembly and stores the
    ''' sum as the "Total Sash Weight" instruction. Parts with no such instruction, or a non-numeric
    ''' value, are skipped. For example, 2.5, "n/a" and 1.25 give "3.75", and an assembly with no
    ''' weighed parts records "0".
    ''' </summary>
    Private Sub AddTotalSashWeigthInstruction_Teutonic(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        Dim sngWeight As Single = 0
        Dim oPart As MultilevelBomPart

        For Each oPart In oAssembly.Parts
            If Not oPart.Instructions("Total Part Weight") Is Nothing Then
                If IsNumeric(oPart.Instructions("Total Part Weight").Value) Then
                    sngWeight = sngWeight + CSng(oPart.Instructions("Total Part Weight").Value)
                End If
            End If
        Next oPart

        AddNewAssembyInstruction(oAssembly, "Total Sash Weight", CStr(sngWeight))

    End Sub

    ''' <summary>
    ''' Returns a glass-side CompSettings in which offsets are always zero and only the thickness
    ''' varies. The values depend on the part description and the parent window's "Sash Style"
    ''' answer. All questions are read from oGlass.ParentWindow, not from oGlass itself.
    ''' </summary>
    Private Function VinylGetCompSettings_Glass_Teutonic(ByRef oGlass As AWindow, ByVal strAssemblyDescription As String, ByVal strPartDescription As String) As CompSettings

        Dim oResult As CompSettings = Nothing
        Dim sngPartThickness As Single
        Dim sngPartThicknessLeftSide As Single
        Dim sngPartThicknessRightSide As Single
        Dim sngPartThicknessSill As Single
        Dim strWindowType As String
        Dim strGlassThickness As String
        Dim strNailFin As String
        Dim strSashStyle As String
        Dim boolIsImpact As Boolean

        strWindowType = CustomString("ReturnWindowProductName", , oGlass.ParentWindow)
        boolIsImpact = CC_IsImpact(oGlass.ParentWindow)
        strNailFin = GetQuestionCurrentBackEndValue(oGlass.ParentWindow, "Performance", "Performance", True)
        strGlassThickness = GetQuestionCurrentBackEndValue(oGlass.ParentWindow, "Glass", "Glass Thickness", True)
        strSashStyle = GetQuestionCurrentBackEndValue(oGlass.ParentWindow, "Unit", "Sash Style", True)

        'look at some conditional settings
        sngPartThickness = 0
        ' These zeros are the result for any part description not matched below, so an unknown
        ' part gets zero thickness on every side.
        sngPartThicknessLeftSide = 0
        sngPartThicknessRightSide = 0
        sngPartThicknessSill = 0

        If strPartDescription = "Sash Part" Then

            ' Sash part thickness is 3.3925 for "118mm T Sash", 2.445 for "74mm Z Sash" and 1.888
            ' for any other style, the same on all four sides.
            Select Case strSashStyle
                Case "118mm T Sash"
                    sngPartThickness = 3.3925
                    sngPartThicknessLeftSide = 3.3925
                    sngPartThicknessRightSide = 3.3925
                    sngPartThicknessSill = 3.3925

                Case "74mm Z Sash"
                    sngPartThickness = 2.445
                    sngPartThicknessLeftSide = 2.445
                    sngPartThicknessRightSide = 2.445
                    sngPartThicknessSill = 2.445

                Case Else
                    sngPartThickness = 1.888
                    sngPartThicknessLeftSide = 1.888
                    sngPartThicknessRightSide = 1.888
                    sngPartThicknessSill = 1.888
            End Select

        ElseIf strPartDescription = "Sash Reinforcement" Then

            ' For reinforcement, the two named styles give positive values (2.125 and 0.997),
            ' while every other style gives -1.546875.
            Select Case strSashStyle
                Case "118mm T Sash"
                    sngPartThickness = 2.125
                    sngPartThicknessLeftSide = 2.125
                    sngPartThicknessRightSide = 2.125
                    sngPartThicknessSill = 2.125

                Case "74mm Z Sash"
                    sngPartThickness = 0.997
                    sngPartThicknessLeftSide = 0.997
                    sngPartThicknessRightSide = 0.997
                    sngPartThicknessSill = 0.997

                Case Else
                    sngPartThickness = -1.546875
                    sngPartThicknessLeftSide = -1.546875
                    sngPartThicknessRightSide = -1.546875
                    sngPartThicknessSill = -1.546875
            End Select
        ElseIf strPartDescription = "Glazing Bead" Or _
               strPartDescription = "Glazing Spline" Then
            ' Glazing bead and glazing spline use 0.2275 on all sides for every sash style, since
            ' the Select has only a Case Else.
            Select Case strSashStyle
                Case Else
                    sngPartThickness = 0.2275
                    sngPartThicknessLeftSide = 0.2275
                    sngPartThicknessRightSide = 0.2275
                    sngPartThicknessSill = 0.2275
            End Select
        End If


        ' Offsets are fixed at zero here. The sngPartThickness value feeds only the head
        ' thickness, while the other three sides take their own variables.
        oResult.HeadO = 0
        oResult.SillO = 0
        oResult.LeftSideO = 0
        oResult.RightSideO = 0

        oResult.HeadT = sngPartThickness
        oResult.LeftSideT = sngPartThicknessLeftSide
        oResult.RightSideT = sngPartThicknessRightSide
        oResult.SillT = sngPartThicknessSill

        ' As in the frame helper, every construction type is set to rectangular, whatever the sash
        ' style or part description.
        oResult.RectHead = ConstructionType.PHD_Rect
        oResult.RectSill = ConstructionType.PHD_Rect
        oResult.RadExtEyeSide = ConstructionType.PHD_Rect
        oResult.RadEyeSill = ConstructionType.PHD_Rect
        oResult.RadQEyeTSide = ConstructionType.PHD_Rect
        oResult.RadGothicHead = ConstructionType.PHD_Rect
        oResult.PolyTrapSSide = ConstructionType.PHD_Rect
        oResult.PolyTrapTSide = ConstructionType.PHD_Rect
        oResult.PolyClipHead = ConstructionType.PHD_Rect
        oResult.PolyPointHead = ConstructionType.PHD_Rect
        oResult.PolyPointSill = ConstructionType.PHD_Rect
        Return oResult

    End Function

End Class
