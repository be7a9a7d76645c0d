' Builds the drawing for a three-sash unit in one frame by reading each glass sub-unit's rail and
' stile answers, choosing frame, interlock and glass edge offsets, and passing them to the
' "TripleSlider" parametric, whose primes and layers are then copied into SourceWindow.oPC. The
' steps run in a fixed order: clear primes, read the "Modify Window Stiles and Rails" answer, and
' fill three-slot per-sash arrays from the sub-units. Offsets are then picked through either the
' swinging-door-transom (hybrid) branch or the sliding-door-transom branch, and finally converted
' to parametric parameters. In the hybrid branch, a visible "Profile" of UID134, URID134, UID214
' or URID214 replaces the earlier choices when CC_RunTransomProfiles returns True. After drawing,
' the parametric's glass list becomes SourceWindow.glass. When the counts call for it, the grille
' pattern is then reapplied and the sub-units are updated from that glass.
Imports System.Math
Imports System.Collections
Imports WeltaRia
Imports WeltaRia.DataAccess



Partial Public Class DrawingOverrideFunctions
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Takes all its input from SourceWindow: frame size and start point, the per-sub-unit
    ''' Dimensions, the "Unit" question group and the series name. Nothing is returned; the results
    ''' are the primes, layers, glass and grille written back onto SourceWindow.
    ''' </summary>
    Sub Draw3Sash1FrameProduct(ByVal SourceWindow As WeltaRia.Window)
        'This routine is the draw override for the triple sash product on a single frame.
        'A unit count is obtained for each of the sashes
        'dimensional default setting criteria is considered

        ClearAllPrimes(SourceWindow)

        ' Slider and hybrid are set once from the transom tests and choose the offset branch;
        ' hybrid is tested first, so a window reported as both takes the hybrid branch.
        Dim Slider As Boolean
        Dim hybrid As Boolean
        ' SashUnitCount is the array slot of the sub-unit being read; it advances for every
        ' sub-unit the search returns, with or without glass, so a glassless unit still uses up a
        ' slot.
        Dim SashUnitCount As Integer
        Dim CurrentDimension As WeltaRia.Dimension

        ' The parametric receives the frame size and start point before any offset is known; the
        ' offset parameters are added only after the branch logic below has settled them.
        Dim TripleSliderWindow As Parametric = DataAccess.GetParametric("TripleSlider")
        TripleSliderWindow.AddParameter("Frame Width", SourceWindow.Width)
        TripleSliderWindow.AddParameter("Frame Height", SourceWindow.Height)
        TripleSliderWindow.AddParameter("StartX", SourceWindow.StartX)
        TripleSliderWindow.AddParameter("StartY", SourceWindow.StartY)

        ' Frame and interlock amounts; the branches below assign them, and any left unassigned
        ' keep the Single default of 0. WindingSealThickness is set only on the profile path,
        ' where it is subtracted from some custom stile widths.
        Dim SideFrameOffset As Single
        Dim HeadSillFrameOffset As Single
        Dim LeftInterlockSize As Single
        Dim RightInterlockSize As Single
        Dim WindingSealThickness As Single

        ' Twelve glass edge offsets: a head, a sill and two vertical edges for each of the three
        ' sashes. The center sash's vertical edges are both interlocks, while each outer sash has
        ' one side edge and one interlock edge.
        Dim GlassLeftHeadOffset As Single
        Dim GlassLeftSillOffset As Single
        Dim GlassLeftSideOffset As Single
        Dim GlassLeftInterlockOffset As Single
        Dim GlassCenterHeadOffset As Single
        Dim GlassCenterSillOffset As Single
        Dim GlassCenterLeftInterlockOffset As Single
        Dim GlassCenterRightInterlockOffset As Single
        Dim GlassRightHeadOffset As Single
        Dim GlassRightSillOffset As Single
        Dim GlassRightSideOffset As Single
        Dim GlassRightInterlockOffset As Single

        ' Starts empty; the branches treat both "" and "No" as the request to use default stiles
        ' and rails.
        Dim ModifyWindowStilesAndRails As String = ""

        Dim ProfileNumber As String
        Dim WindowOperation As String
        Dim PanelStyle As String

        ' Per-sash answer text, used to tell standard rails and stiles from other types; an entry
        ' stays Nothing when the dimension is hidden or missing.
        Dim SashTopRailType() As String
        Dim SashBottomRailType() As String
        Dim SashLeftStileType() As String
        Dim SashRightStileType() As String

        ' Per-sash numeric widths, read only when an edge's type is not a standard one; an entry
        ' stays 0 when no value was read.
        Dim Sash1TopRailUnit() As Single
        Dim Sash1BottomRailUnit() As Single
        Dim Sash1LeftStileUnit() As Single
        Dim Sash1RightStileUnit() As Single

        ' Sash1Face and Sash2Face are overwritten by each glazed sub-unit whose stile has an
        ' answer, even when that stile is hidden. After the loop they hold the last such unit's
        ' left and right stile text. Only Sash1Face is read later, to pick the winding seal
        ' thickness.
        Dim Sash1Face As String = ""
        Dim Sash2Face As String = ""

        'check whether there are  modifications
        CurrentDimension = SourceWindow.Dimensions("Modify Window Stiles and Rails")

        ' The answer is taken only when the dimension exists, is visible and has a visible current
        ' answer; otherwise ModifyWindowStilesAndRails stays "" and the default-stiles paths run.
        If Not CurrentDimension Is Nothing Then
            If CurrentDimension.Visible Then
                If Not CurrentDimension.CurrentAnswer Is Nothing AndAlso CurrentDimension.CurrentAnswer.Visible Then
                    ModifyWindowStilesAndRails = CurrentDimension.CurrentAnswer.ToString
                End If
            End If
        End If

        ' ReDim(2) gives each array indexes 0 to 2, and the branches read slot 0 as the left sash,
        ' 1 as the center and 2 as the right.
        ReDim SashTopRailType(2)
        ReDim SashBottomRailType(2)
        ReDim SashLeftStileType(2)
        ReDim SashRightStileType(2)

        ' Rail and stile widths per sash; an edge whose type is standard uses a fixed value
        ' instead, so these numbers matter only for other types.
        ReDim Sash1TopRailUnit(2)
        ReDim Sash1BottomRailUnit(2)
        ReDim Sash1LeftStileUnit(2)
        ReDim Sash1RightStileUnit(2)

        'sash count

        SashUnitCount = 0


        ' Sub-units are taken in the order FindSubUnits returns them, and that order decides which
        ' slot, and so which sash position, each unit fills.
        For Each oUnit As WeltaRia.AWindow In CommonConstants.FindSubUnits(SourceWindow, "Glass")
            ' A sub-unit with no glass is not read, but it still advances SashUnitCount below,
            ' leaving its slot at Nothing and 0.
            If CType(oUnit, AWindow).glass.Count > 0 Then

                ' All four edges follow one pattern. The type text is stored only when the
                ' dimension is visible. A non-Custom answer supplies its own FloatValue. A Custom
                ' answer takes the FloatValue of the matching Specify dimension when that
                ' dimension exists, has an answer and is visible.
                If Not oUnit.Dimensions("Window Top Rail") Is Nothing AndAlso Not oUnit.Dimensions("Window Top Rail").CurrentAnswer Is Nothing Then
                    If oUnit.Dimensions("Window Top Rail").Visible Then       'check if the window top rail field is visible for the window and use this value
                        SashTopRailType(SashUnitCount) = oUnit.Dimensions("Window Top Rail").CurrentAnswer.ToString
                        ' Example: an answer of "Custom" with a visible Specify Window Top Rail of
                        ' 3.5 stores type "Custom" and unit 3.5, and later branches use 3.5
                        ' because the type is not "Standard Top Rail".
                        If Not oUnit.Dimensions("Window Top Rail").CurrentAnswer.ToString = "Custom" Then
                            Sash1TopRailUnit(SashUnitCount) = oUnit.Dimensions("Window Top Rail").CurrentAnswer.FloatValue
                        ElseIf Not oUnit.Dimensions("Specify Window Top Rail") Is Nothing Then      'otherwise use the value of the specified dimension
                            ' A Custom answer whose Specify dimension is hidden or has no answer
                            ' leaves the unit at 0, and the later branches then use 0 as that
                            ' glass offset.
                            If Not oUnit.Dimensions("Specify Window Top Rail").CurrentAnswer Is Nothing AndAlso oUnit.Dimensions("Specify Window Top Rail").Visible Then
                                Sash1TopRailUnit(SashUnitCount) = oUnit.Dimensions("Specify Window Top Rail").CurrentAnswer.FloatValue
                            End If
                        End If
                    End If
                End If

                ' Same reading as the top rail, into the bottom rail slot of this sash.
                If Not oUnit.Dimensions("Window Bottom Rail") Is Nothing AndAlso Not oUnit.Dimensions("Window Bottom Rail").CurrentAnswer Is Nothing Then
                    If oUnit.Dimensions("Window Bottom Rail").Visible Then
                        SashBottomRailType(SashUnitCount) = oUnit.Dimensions("Window Bottom Rail").CurrentAnswer.ToString
                        If Not oUnit.Dimensions("Window Bottom Rail").CurrentAnswer.ToString = "Custom" Then
                            Sash1BottomRailUnit(SashUnitCount) = oUnit.Dimensions("Window Bottom Rail").CurrentAnswer.FloatValue
                        ElseIf Not oUnit.Dimensions("Specify Window Bottom Rail") Is Nothing Then
                            If Not oUnit.Dimensions("Specify Window Bottom Rail").CurrentAnswer Is Nothing AndAlso oUnit.Dimensions("Specify Window Bottom Rail").Visible Then
                                Sash1BottomRailUnit(SashUnitCount) = oUnit.Dimensions("Specify Window Bottom Rail").CurrentAnswer.FloatValue
                            End If
                        End If
                    End If
                End If


                ' The left stile text is copied into Sash1Face before the visibility test, so a
                ' hidden stile still sets it.
                If Not oUnit.Dimensions("Window Left Stile") Is Nothing AndAlso Not oUnit.Dimensions("Window Left Stile").CurrentAnswer Is Nothing Then
                    Sash1Face = oUnit.Dimensions("Window Left Stile").CurrentAnswer.ToString
                    If oUnit.Dimensions("Window Left Stile").Visible Then
                        SashLeftStileType(SashUnitCount) = oUnit.Dimensions("Window Left Stile").CurrentAnswer.ToString
                        If Not oUnit.Dimensions("Window Left Stile").CurrentAnswer.ToString = "Custom" Then
                            Sash1LeftStileUnit(SashUnitCount) = oUnit.Dimensions("Window Left Stile").CurrentAnswer.FloatValue
                        ElseIf Not oUnit.Dimensions("Specify Window Left Stile") Is Nothing Then
                            If Not oUnit.Dimensions("Specify Window Left Stile").CurrentAnswer Is Nothing AndAlso oUnit.Dimensions("Specify Window Left Stile").Visible Then
                                Sash1LeftStileUnit(SashUnitCount) = oUnit.Dimensions("Specify Window Left Stile").CurrentAnswer.FloatValue
                            End If
                        End If
                    End If
                End If

                ' Same reading for the right stile, with Sash2Face taking the text before the
                ' visibility test.
                If Not oUnit.Dimensions("Window Right Stile") Is Nothing AndAlso Not oUnit.Dimensions("Window Right Stile").CurrentAnswer Is Nothing Then
                    Sash2Face = oUnit.Dimensions("Window Right Stile").CurrentAnswer.ToString
                    If oUnit.Dimensions("Window Right Stile").Visible Then
                        SashRightStileType(SashUnitCount) = oUnit.Dimensions("Window Right Stile").CurrentAnswer.ToString
                        If Not oUnit.Dimensions("Window Right Stile").CurrentAnswer.ToString = "Custom" Then
                            Sash1RightStileUnit(SashUnitCount) = oUnit.Dimensions("Window Right Stile").CurrentAnswer.FloatValue
                        ElseIf Not oUnit.Dimensions("Specify Window Right Stile") Is Nothing Then
                            If Not oUnit.Dimensions("Specify Window Right Stile").CurrentAnswer Is Nothing AndAlso oUnit.Dimensions("Specify Window Right Stile").Visible Then
                                Sash1RightStileUnit(SashUnitCount) = oUnit.Dimensions("Specify Window Right Stile").CurrentAnswer.FloatValue
                            End If
                        End If
                    End If
                End If

            End If

            ' Advances outside the glass test, so slot positions follow the sub-unit list rather
            ' than the number of glazed units.
            SashUnitCount = SashUnitCount + 1

        Next

        ' PanelStyle, WindowOperation and the transom tests are read for the whole window, not per
        ' sash, and pick the branch and default offsets below.
        PanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style")
        WindowOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation")
        ' When both transom tests are False, no branch runs and every offset stays 0. With a Width
        ' of 60, for example, the Proportion becomes (60 + 6 × 0.5) / 3 = 21.
        hybrid = CSSharedFunctions.CC_IsSwingingDoorTransom(SourceWindow)
        Slider = CSSharedFunctions.CC_IsSlidingDoorTransom(SourceWindow)
        ProfileNumber = ""
        ' ProfileNumber stays "" unless the Unit group and its Profile question exist and the
        ' question is visible; an empty value skips the profile override.
        If Not SourceWindow.QuestionGroups("Unit") Is Nothing AndAlso Not SourceWindow.QuestionGroups("Unit").Questions("Profile") Is Nothing AndAlso SourceWindow.QuestionGroups("Unit").Questions("Profile").Visible Then
            ProfileNumber = SourceWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString
        End If
        ' The hybrid path splits three ways: Outswing in Heritage or Ultra, Outswing in any other
        ' series, or any other operation. Each path sets both frame offsets, both interlock sizes
        ' and all twelve glass offsets. The profile override afterwards may replace them.
        If hybrid = True Then
            ' Any operation text other than exactly "Outswing" takes the Oxxxo path below.
            If WindowOperation = "Outswing" Then
                ' Heritage uses 1.125 for the head and sill frame offset and Ultra 1.1875; the
                ' same series test picks most values in this branch.
                If SourceWindow.SeriesName = "Heritage Series" Or SourceWindow.SeriesName = "Ultra Series" Then
                    If SourceWindow.SeriesName = "Heritage Series" Then
                        HeadSillFrameOffset = 1.125
                    Else
                        HeadSillFrameOffset = 1.1875
                    End If
                    ' Default stiles and rails: offsets depend only on PanelStyle and series and
                    ' are the same for all three sashes.
                    If ModifyWindowStilesAndRails = "No" Or ModifyWindowStilesAndRails = "" Then
                        ' Wide Stiles gives 4.53125 on every vertical glass edge and a nonzero
                        ' interlock size on both sides.
                        If PanelStyle = "Wide Stiles" Then
                            SideFrameOffset = 1.1875
                            GlassLeftSideOffset = 4.53125
                            GlassLeftInterlockOffset = 4.53125
                            GlassCenterLeftInterlockOffset = 4.53125
                            GlassCenterRightInterlockOffset = 4.53125
                            GlassRightInterlockOffset = 4.53125
                            GlassRightSideOffset = 4.53125
                            ' Interlock size here depends only on series: 1.0625 for Heritage and
                            ' 1.0 for Ultra.
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                LeftInterlockSize = 1.0625
                                RightInterlockSize = 1.0625
                            Else
                                LeftInterlockSize = 1.0
                                RightInterlockSize = 1.0
                            End If
                        Else
                            ' Any other PanelStyle: vertical edges use the series' regular value,
                            ' 2.4375 for Heritage or 2.625 for Ultra, and both interlock sizes are
                            ' 0.
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                SideFrameOffset = 1.125
                                GlassLeftSideOffset = 2.4375
                                GlassLeftInterlockOffset = 2.4375
                                GlassCenterLeftInterlockOffset = 2.4375
                                GlassCenterRightInterlockOffset = 2.4375
                                GlassRightInterlockOffset = 2.4375
                                GlassRightSideOffset = 2.4375
                            Else
                                SideFrameOffset = 1.1875
                                GlassLeftSideOffset = 2.625
                                GlassLeftInterlockOffset = 2.625
                                GlassCenterLeftInterlockOffset = 2.625
                                GlassCenterRightInterlockOffset = 2.625
                                GlassRightInterlockOffset = 2.625
                                GlassRightSideOffset = 2.625
                            End If
                            LeftInterlockSize = 0
                            RightInterlockSize = 0
                        End If
                        ' Heads and sills take the series' regular value whatever the PanelStyle
                        ' is.
                        If SourceWindow.SeriesName = "Heritage Series" Then
                            GlassLeftHeadOffset = 2.4375
                            GlassLeftSillOffset = 2.4375
                            GlassCenterHeadOffset = 2.4375
                            GlassCenterSillOffset = 2.4375
                            GlassRightHeadOffset = 2.4375
                            GlassRightSillOffset = 2.4375
                        Else
                            GlassLeftHeadOffset = 2.625
                            GlassLeftSillOffset = 2.625
                            GlassCenterHeadOffset = 2.625
                            GlassCenterSillOffset = 2.625
                            GlassRightHeadOffset = 2.625
                            GlassRightSillOffset = 2.625
                        End If
                    Else
                        ' Modified stiles and rails: each sash edge follows its own answer. A
                        ' standard rail takes the series' regular value. Any other text, including
                        ' a hidden rail whose type is Nothing, takes the unit array value, which
                        ' is 0 if nothing was read.
                        If SashTopRailType(0) = "Standard Top Rail" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                GlassLeftHeadOffset = 2.4375
                            Else
                                GlassLeftHeadOffset = 2.625
                            End If
                        Else
                            ' Example: a visible top rail answer with FloatValue 3.0 and text
                            ' other than "Standard Top Rail" makes GlassLeftHeadOffset 3.0.
                            GlassLeftHeadOffset = Sash1TopRailUnit(0)
                        End If
                        If SashTopRailType(1) = "Standard Top Rail" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                GlassCenterHeadOffset = 2.4375
                            Else
                                GlassCenterHeadOffset = 2.625
                            End If
                        Else
                            GlassCenterHeadOffset = Sash1TopRailUnit(1)
                        End If
                        If SashTopRailType(2) = "Standard Top Rail" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                GlassRightHeadOffset = 2.4375
                            Else
                                GlassRightHeadOffset = 2.625
                            End If
                        Else
                            GlassRightHeadOffset = Sash1TopRailUnit(2)
                        End If

                        ' Sills follow the same rule as heads, keyed on "Standard Bottom Rail".
                        If SashBottomRailType(0) = "Standard Bottom Rail" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                GlassLeftSillOffset = 2.4375
                            Else
                                GlassLeftSillOffset = 2.625
                            End If
                        Else
                            GlassLeftSillOffset = Sash1BottomRailUnit(0)
                        End If
                        If SashBottomRailType(1) = "Standard Bottom Rail" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                GlassCenterSillOffset = 2.4375
                            Else
                                GlassCenterSillOffset = 2.625
                            End If
                        Else
                            GlassCenterSillOffset = Sash1BottomRailUnit(1)
                        End If
                        If SashBottomRailType(2) = "Standard Bottom Rail" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                GlassRightSillOffset = 2.4375
                            Else
                                GlassRightSillOffset = 2.625
                            End If
                        Else
                            GlassRightSillOffset = Sash1BottomRailUnit(2)
                        End If

                        ' Stiles have three cases. Either regular standard name gives the series'
                        ' regular value. The wide standard name gives 4.53125. Any other text
                        ' takes the unit array value.
                        If SashLeftStileType(0) = "Standard Left Regular Stile" Or SashLeftStileType(0) = "Standard Left Stile" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                GlassLeftSideOffset = 2.4375
                            Else
                                GlassLeftSideOffset = 2.625
                            End If
                        ElseIf SashLeftStileType(0) = "Standard Left Wide Stile" Then
                            GlassLeftSideOffset = 4.53125
                        Else
                            GlassLeftSideOffset = Sash1LeftStileUnit(0)
                        End If

                        ' The left sash's right stile also sets SideFrameOffset and
                        ' LeftInterlockSize. A wide right stile sets SideFrameOffset to 1.1875
                        ' even for Heritage and gives the interlock its series size. The other two
                        ' cases give an interlock of 0.
                        If SashRightStileType(0) = "Standard Right Regular Stile" Or SashRightStileType(0) = "Standard Right Stile" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                GlassLeftInterlockOffset = 2.4375
                                SideFrameOffset = 1.125
                            Else
                                GlassLeftInterlockOffset = 2.625
                                SideFrameOffset = 1.1875
                            End If
                            LeftInterlockSize = 0
                        ElseIf SashRightStileType(0) = "Standard Right Wide Stile" Then
                            GlassLeftInterlockOffset = 4.53125
                            SideFrameOffset = 1.1875
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                LeftInterlockSize = 1.0625
                            Else
                                LeftInterlockSize = 1.0
                            End If
                        Else
                            ' Custom right stile: the unit width is used directly, no interlock
                            ' size is added, and the frame offset follows the series.
                            GlassLeftInterlockOffset = Sash1RightStileUnit(0)
                            LeftInterlockSize = 0
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                SideFrameOffset = 1.125
                            Else
                                SideFrameOffset = 1.1875
                            End If
                        End If

                        ' The center sash's left stile sets only its glass edge; the left
                        ' interlock size was already fixed by the left sash's right stile.
                        If SashLeftStileType(1) = "Standard Left Regular Stile" Or SashLeftStileType(1) = "Standard Left Stile" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                GlassCenterLeftInterlockOffset = 2.4375
                            Else
                                GlassCenterLeftInterlockOffset = 2.625
                            End If
                        ElseIf SashLeftStileType(1) = "Standard Left Wide Stile" Then
                            GlassCenterLeftInterlockOffset = 4.53125
                        Else
                            GlassCenterLeftInterlockOffset = Sash1LeftStileUnit(1)
                        End If
                        ' The center sash's right stile sets RightInterlockSize in the same way
                        ' the left sash's right stile set LeftInterlockSize.
                        If SashRightStileType(1) = "Standard Right Regular Stile" Or SashRightStileType(1) = "Standard Right Stile" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                GlassCenterRightInterlockOffset = 2.4375
                            Else
                                GlassCenterRightInterlockOffset = 2.625
                            End If
                            RightInterlockSize = 0
                        ElseIf SashRightStileType(1) = "Standard Right Wide Stile" Then
                            GlassCenterRightInterlockOffset = 4.53125
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                RightInterlockSize = 1.0625
                            Else
                                RightInterlockSize = 1.0
                            End If
                        Else
                            GlassCenterRightInterlockOffset = Sash1RightStileUnit(1)
                            RightInterlockSize = 0
                        End If
                        ' The right sash's left stile gives its interlock-side glass edge; no
                        ' interlock size is set here.
                        If SashLeftStileType(2) = "Standard Left Regular Stile" Or SashLeftStileType(2) = "Standard Left Stile" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                GlassRightInterlockOffset = 2.4375
                            Else
                                GlassRightInterlockOffset = 2.625
                            End If
                        ElseIf SashLeftStileType(2) = "Standard Left Wide Stile" Then
                            GlassRightInterlockOffset = 4.53125
                        Else
                            GlassRightInterlockOffset = Sash1LeftStileUnit(2)
                        End If

                        ' The right sash's right stile gives its outer side glass edge.
                        If SashRightStileType(2) = "Standard Right Regular Stile" Or SashRightStileType(2) = "Standard Right Stile" Then
                            If SourceWindow.SeriesName = "Heritage Series" Then
                                GlassRightSideOffset = 2.4375
                            Else
                                GlassRightSideOffset = 2.625
                            End If
                        ElseIf SashRightStileType(2) = "Standard Right Wide Stile" Then
                            GlassRightSideOffset = 4.53125
                        Else
                            GlassRightSideOffset = Sash1RightStileUnit(2)
                        End If
                    End If

                Else   '8425
                    ' Outswing in any series other than Heritage or Ultra: fixed 1.125 frame
                    ' offsets, 2.4375 on every glass edge and no interlock, regardless of the
                    ' stile and rail answers.
                    SideFrameOffset = 1.125
                    HeadSillFrameOffset = 1.125

                    GlassLeftSideOffset = 2.4375
                    GlassLeftInterlockOffset = 2.4375
                    GlassCenterLeftInterlockOffset = 2.4375
                    GlassCenterRightInterlockOffset = 2.4375
                    GlassRightInterlockOffset = 2.4375
                    GlassRightSideOffset = 2.4375

                    GlassLeftHeadOffset = 2.4375
                    GlassLeftSillOffset = 2.4375
                    GlassCenterHeadOffset = 2.4375
                    GlassCenterSillOffset = 2.4375
                    GlassRightHeadOffset = 2.4375
                    GlassRightSillOffset = 2.4375

                    LeftInterlockSize = 0
                    RightInterlockSize = 0
                End If
            Else    '  Oxxxo
                ' Non-Outswing hybrid: both frame offsets are 0.8125 for every series.
                SideFrameOffset = 0.8125
                HeadSillFrameOffset = 0.8125

                ' Default stiles: Wide Stiles gives 4.53125 vertical edges with 0.8125 interlocks,
                ' and any other style gives 2.4375 with no interlock.
                If ModifyWindowStilesAndRails = "No" Or ModifyWindowStilesAndRails = "" Then
                    If PanelStyle = "Wide Stiles" Then
                        GlassLeftSideOffset = 4.53125
                        GlassLeftInterlockOffset = 4.53125
                        GlassCenterLeftInterlockOffset = 4.53125
                        GlassCenterRightInterlockOffset = 4.53125
                        GlassRightInterlockOffset = 4.53125
                        GlassRightSideOffset = 4.53125
                        LeftInterlockSize = 0.8125
                        RightInterlockSize = 0.8125
                    Else
                        GlassLeftSideOffset = 2.4375
                        GlassLeftInterlockOffset = 2.4375
                        GlassCenterLeftInterlockOffset = 2.4375
                        GlassCenterRightInterlockOffset = 2.4375
                        GlassRightInterlockOffset = 2.4375
                        GlassRightSideOffset = 2.4375
                        LeftInterlockSize = 0
                        RightInterlockSize = 0
                    End If

                    ' Ultra starts heads and sills at 2.625 and drops them to 2.4375 only when
                    ' PanelStyle is exactly "Regular Stiles", so Ultra with "Wide Stiles" keeps
                    ' 2.625; every other series uses 2.4375.
                    If SourceWindow.SeriesName = "Ultra Series" Then
                        GlassLeftHeadOffset = 2.625
                        GlassLeftSillOffset = 2.625
                        GlassCenterHeadOffset = 2.625
                        GlassCenterSillOffset = 2.625
                        GlassRightHeadOffset = 2.625
                        GlassRightSillOffset = 2.625
                        If PanelStyle = "Regular Stiles" Then
                            GlassLeftHeadOffset = 2.4375
                            GlassLeftSillOffset = 2.4375
                            GlassCenterHeadOffset = 2.4375
                            GlassCenterSillOffset = 2.4375
                            GlassRightHeadOffset = 2.4375
                            GlassRightSillOffset = 2.4375
                        End If
                    Else
                        GlassLeftHeadOffset = 2.4375
                        GlassLeftSillOffset = 2.4375
                        GlassCenterHeadOffset = 2.4375
                        GlassCenterSillOffset = 2.4375
                        GlassRightHeadOffset = 2.4375
                        GlassRightSillOffset = 2.4375
                    End If
                Else
                    ' Modified path: standard rails give 2.4375 and others use the unit arrays.
                    ' Heads and sills are set first because the Ultra wide-stile checks below may
                    ' raise them.
                    If SashTopRailType(0) = "Standard Top Rail" Then
                        GlassLeftHeadOffset = 2.4375
                    Else
                        GlassLeftHeadOffset = Sash1TopRailUnit(0)
                    End If
                    If SashTopRailType(1) = "Standard Top Rail" Then
                        GlassCenterHeadOffset = 2.4375
                    Else
                        GlassCenterHeadOffset = Sash1TopRailUnit(1)
                    End If
                    If SashTopRailType(2) = "Standard Top Rail" Then
                        GlassRightHeadOffset = 2.4375
                    Else
                        GlassRightHeadOffset = Sash1TopRailUnit(2)
                    End If

                    If SashBottomRailType(0) = "Standard Bottom Rail" Then
                        GlassLeftSillOffset = 2.4375
                    Else
                        GlassLeftSillOffset = Sash1BottomRailUnit(0)
                    End If
                    If SashBottomRailType(1) = "Standard Bottom Rail" Then
                        GlassCenterSillOffset = 2.4375
                    Else
                        GlassCenterSillOffset = Sash1BottomRailUnit(1)
                    End If
                    If SashBottomRailType(2) = "Standard Bottom Rail" Then
                        GlassRightSillOffset = 2.4375
                    Else
                        GlassRightSillOffset = Sash1BottomRailUnit(2)
                    End If

                    ' Left sash's left stile: standard regular gives 2.4375, wide gives 4.53125
                    ' and may trigger the Ultra raise, and any other text uses the unit array.
                    If SashLeftStileType(0) = "Standard Left Regular Stile" Or SashLeftStileType(0) = "Standard Left Stile" Then
                        GlassLeftSideOffset = 2.4375
                    ElseIf SashLeftStileType(0) = "Standard Left Wide Stile" Then
                        GlassLeftSideOffset = 4.53125
                        ' Ultra only: a wide left stile on a standard rail raises this sash's
                        ' head or sill offset to 2.625. This replaces the 2.4375 set just above.
                        If SourceWindow.SeriesName = "Ultra Series" Then
                            If SashTopRailType(0) = "Standard Top Rail" Then GlassLeftHeadOffset = 2.625
                            If SashBottomRailType(0) = "Standard Bottom Rail" Then GlassLeftSillOffset = 2.625
                        End If
                    Else
                        GlassLeftSideOffset = Sash1LeftStileUnit(0)
                    End If

                    ' The left sash's right stile sets LeftInterlockSize: 0.8125 only for the wide
                    ' standard stile, otherwise 0.
                    If SashRightStileType(0) = "Standard Right Regular Stile" Or SashRightStileType(0) = "Standard Right Stile" Then
                        GlassLeftInterlockOffset = 2.4375
                        LeftInterlockSize = 0
                    ElseIf SashRightStileType(0) = "Standard Right Wide Stile" Then
                        GlassLeftInterlockOffset = 4.53125
                        LeftInterlockSize = 0.8125
                    Else
                        GlassLeftInterlockOffset = Sash1RightStileUnit(0)
                        LeftInterlockSize = 0
                    End If

                    If SashLeftStileType(1) = "Standard Left Regular Stile" Or SashLeftStileType(1) = "Standard Left Stile" Then
                        GlassCenterLeftInterlockOffset = 2.4375
                    ElseIf SashLeftStileType(1) = "Standard Left Wide Stile" Then
                        GlassCenterLeftInterlockOffset = 4.53125
                        ' The center sash gets the same Ultra raise, triggered by its left stile.
                        If SourceWindow.SeriesName = "Ultra Series" Then
                            If SashTopRailType(1) = "Standard Top Rail" Then GlassCenterHeadOffset = 2.625
                            If SashBottomRailType(1) = "Standard Bottom Rail" Then GlassCenterSillOffset = 2.625
                        End If
                    Else
                        GlassCenterLeftInterlockOffset = Sash1LeftStileUnit(1)
                    End If
                    ' The center sash's right stile sets RightInterlockSize: 0.8125 only when
                    ' wide, otherwise 0.
                    If SashRightStileType(1) = "Standard Right Regular Stile" Or SashRightStileType(1) = "Standard Right Stile" Then
                        GlassCenterRightInterlockOffset = 2.4375
                        RightInterlockSize = 0
                    ElseIf SashRightStileType(1) = "Standard Right Wide Stile" Then
                        GlassCenterRightInterlockOffset = 4.53125
                        RightInterlockSize = 0.8125
                    Else
                        GlassCenterRightInterlockOffset = Sash1RightStileUnit(1)
                        RightInterlockSize = 0
                    End If

                    ' The right sash's left stile sets only its glass edge; RightInterlockSize was
                    ' fixed by the center sash's right stile.
                    If SashLeftStileType(2) = "Standard Left Regular Stile" Or SashLeftStileType(2) = "Standard Left Stile" Then
                        GlassRightInterlockOffset = 2.4375
                    ElseIf SashLeftStileType(2) = "Standard Left Wide Stile" Then
                        GlassRightInterlockOffset = 4.53125
                    Else
                        GlassRightInterlockOffset = Sash1LeftStileUnit(2)
                    End If

                    If SashRightStileType(2) = "Standard Right Regular Stile" Or SashRightStileType(2) = "Standard Right Stile" Then
                        GlassRightSideOffset = 2.4375
                    ElseIf SashRightStileType(2) = "Standard Right Wide Stile" Then
                        GlassRightSideOffset = 4.53125
                        ' The right sash's raise is triggered by its right stile, its outer edge,
                        ' rather than its left stile.
                        If SourceWindow.SeriesName = "Ultra Series" Then
                            If SashTopRailType(2) = "Standard Top Rail" Then GlassRightHeadOffset = 2.625
                            If SashBottomRailType(2) = "Standard Bottom Rail" Then GlassRightSillOffset = 2.625
                        End If
                    Else
                        GlassRightSideOffset = Sash1RightStileUnit(2)
                    End If
                End If
            End If

            ' The profile override runs after the operation branches, so every value it assigns
            ' replaces theirs. It needs a non-empty profile and CC_RunTransomProfiles returning
            ' True.
            If Not ProfileNumber = "" Then
                If CSSharedFunctions.CC_RunTransomProfiles(SourceWindow) Then
                    ' Only these four profile values change anything; in each of them the frame
                    ' offsets become 0.875 and both interlocks 0.8125.
                    If ProfileNumber = "UID134" Or ProfileNumber = "URID134" Or ProfileNumber = "UID214" Or ProfileNumber = "URID214" Then
                        HeadSillFrameOffset = 0.875
                        SideFrameOffset = 0.875
                        LeftInterlockSize = 0.8125
                        RightInterlockSize = 0.8125
                        ' WindingSealThickness is 0.0625, or 0.15625 when the last-read left stile
                        ' text is 3 followed by an inch mark.
                        WindingSealThickness = 0.0625
                        If Sash1Face = "3""" Then
                            WindingSealThickness = 0.15625
                        End If
                        ' Here "Regular Stiles" and "Wide Stiles" also count as default answers.
                        ' The wide edges apply when either PanelStyle or the modify answer says
                        ' "Wide Stiles".
                        If ModifyWindowStilesAndRails = "No" Or ModifyWindowStilesAndRails = "" Or ModifyWindowStilesAndRails = "Regular Stiles" Or ModifyWindowStilesAndRails = "Wide Stiles" Then
                            If PanelStyle = "Wide Stiles" Or ModifyWindowStilesAndRails = "Wide Stiles" Then
                                GlassLeftSideOffset = 4.53125
                                GlassLeftInterlockOffset = 4.53125
                                GlassCenterLeftInterlockOffset = 4.53125
                                GlassCenterRightInterlockOffset = 4.53125
                                GlassRightInterlockOffset = 4.53125
                                GlassRightSideOffset = 4.53125
                            Else
                                GlassLeftSideOffset = 2.625
                                GlassLeftInterlockOffset = 2.625
                                GlassCenterLeftInterlockOffset = 2.625
                                GlassCenterRightInterlockOffset = 2.625
                                GlassRightInterlockOffset = 2.625
                                GlassRightSideOffset = 2.625
                            End If
                            ' In these default cases heads and sills take 2.625, even where the
                            ' earlier branch chose 2.4375.
                            GlassLeftHeadOffset = 2.625
                            GlassLeftSillOffset = 2.625
                            GlassCenterHeadOffset = 2.625
                            GlassCenterSillOffset = 2.625
                            GlassRightHeadOffset = 2.625
                            GlassRightSillOffset = 2.625
                        Else
                            ' Any other modify answer: each edge is chosen per sash, with 2.625
                            ' for standard types, 4.53125 for wide stiles and the unit array
                            ' otherwise.
                            If SashTopRailType(0) = "Standard Top Rail" Then
                                GlassLeftHeadOffset = 2.625
                            Else
                                GlassLeftHeadOffset = Sash1TopRailUnit(0)
                            End If
                            If SashTopRailType(1) = "Standard Top Rail" Then
                                GlassCenterHeadOffset = 2.625
                            Else
                                GlassCenterHeadOffset = Sash1TopRailUnit(1)
                            End If
                            If SashTopRailType(2) = "Standard Top Rail" Then
                                GlassRightHeadOffset = 2.625
                            Else
                                GlassRightHeadOffset = Sash1TopRailUnit(2)
                            End If
                            If SashBottomRailType(0) = "Standard Bottom Rail" Then
                                GlassLeftSillOffset = 2.625
                            Else
                                GlassLeftSillOffset = Sash1BottomRailUnit(0)
                            End If
                            If SashBottomRailType(1) = "Standard Bottom Rail" Then
                                GlassCenterSillOffset = 2.625
                            Else
                                GlassCenterSillOffset = Sash1BottomRailUnit(1)
                            End If
                            If SashBottomRailType(2) = "Standard Bottom Rail" Then
                                GlassRightSillOffset = 2.625
                            Else
                                GlassRightSillOffset = Sash1BottomRailUnit(2)
                            End If
                            If SashLeftStileType(0) = "Standard Left Regular Stile" Or SashLeftStileType(0) = "Standard Left Stile" Then
                                GlassLeftSideOffset = 2.625
                            ElseIf SashLeftStileType(0) = "Standard Left Wide Stile" Then
                                GlassLeftSideOffset = 4.53125
                            Else
                                GlassLeftSideOffset = Sash1LeftStileUnit(0)
                            End If
                            ' Interlock sizes in this block stay at the 0.8125 set above, whatever
                            ' the stile types are.
                            If SashRightStileType(0) = "Standard Right Regular Stile" Or SashRightStileType(0) = "Standard Right Stile" Then
                                GlassLeftInterlockOffset = 2.625
                            ElseIf SashRightStileType(0) = "Standard Right Wide Stile" Then
                                GlassLeftInterlockOffset = 4.53125
                            Else
                                ' The seal thickness is subtracted from a non-standard width on
                                ' three edges only. Example: a custom width of 3.0 with a seal of
                                ' 0.0625 gives 2.9375.
                                GlassLeftInterlockOffset = Sash1RightStileUnit(0) - WindingSealThickness
                            End If

                            If SashLeftStileType(1) = "Standard Left Regular Stile" Or SashLeftStileType(1) = "Standard Left Stile" Then
                                GlassCenterLeftInterlockOffset = 2.625
                            ElseIf SashLeftStileType(1) = "Standard Left Wide Stile" Then
                                GlassCenterLeftInterlockOffset = 4.53125
                            Else
                                GlassCenterLeftInterlockOffset = Sash1LeftStileUnit(1)
                            End If
                            If SashRightStileType(1) = "Standard Right Regular Stile" Or SashRightStileType(1) = "Standard Right Stile" Then
                                GlassCenterRightInterlockOffset = 2.625
                            ElseIf SashRightStileType(1) = "Standard Right Wide Stile" Then
                                GlassCenterRightInterlockOffset = 4.53125
                            Else
                                ' The center sash's right stile also loses the seal thickness,
                                ' while its left stile, set just above, does not.
                                GlassCenterRightInterlockOffset = Sash1RightStileUnit(1) - WindingSealThickness
                            End If

                            If SashLeftStileType(2) = "Standard Left Regular Stile" Or SashLeftStileType(2) = "Standard Left Stile" Then
                                GlassRightInterlockOffset = 2.625
                            ElseIf SashLeftStileType(2) = "Standard Left Wide Stile" Then
                                GlassRightInterlockOffset = 4.53125
                            Else
                                ' The right sash's left stile loses the seal thickness, while its
                                ' right side edge below keeps the full unit width.
                                GlassRightInterlockOffset = Sash1LeftStileUnit(2) - WindingSealThickness
                            End If

                            If SashRightStileType(2) = "Standard Right Regular Stile" Or SashRightStileType(2) = "Standard Right Stile" Then
                                GlassRightSideOffset = 2.625
                            ElseIf SashRightStileType(2) = "Standard Right Wide Stile" Then
                                GlassRightSideOffset = 4.53125
                            Else
                                GlassRightSideOffset = Sash1RightStileUnit(2)
                            End If
                        End If
                    End If
                End If
            End If

        ElseIf Slider = True Then   '   for slider

            ' Slider path: interlocks are 0 and frames 1.125 by default. It uses three base glass
            ' values: one for heads and sills, one for regular vertical edges and one for wide
            ' vertical edges.
            Dim TransomPanelStyle As String
            ' TransomPanelStyle comes from the Sash Material question and is only compared with
            ' "Extruded".
            TransomPanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material")

            LeftInterlockSize = 0
            RightInterlockSize = 0
            HeadSillFrameOffset = 1.125
            SideFrameOffset = 1.125
            ' Defaults for other series and materials: 2.984375 for heads, sills and regular
            ' edges, and 4.625 for wide edges.
            Dim GlassLeftRightSillOffset As Single = 2.984375
            Dim GlassLeftRightSideOffset As Single = 2.984375
            Dim GlassLeftRightInterlockOffset As Single = 4.625
            ' VistaLuxe is tested before the Extruded sash material, so a VistaLuxe unit keeps
            ' 3.125 and 5.125 whatever its material.
            If SourceWindow.SeriesName = "VistaLuxe Collection" Then
                HeadSillFrameOffset = 1.1875
                SideFrameOffset = 1.1875
                GlassLeftRightSillOffset = 3.125
                GlassLeftRightSideOffset = 3.125
                GlassLeftRightInterlockOffset = 5.125
            ElseIf TransomPanelStyle = "Extruded" Then   'V 1749-1804
                HeadSillFrameOffset = 1.1875
                SideFrameOffset = 1.1875
                GlassLeftRightSillOffset = 2.625
                GlassLeftRightSideOffset = 2.625
                GlassLeftRightInterlockOffset = 4.53125
            End If
            ' Default stiles: PanelStyle picks the wide or regular base for all six vertical
            ' edges, and all heads and sills take the head/sill base.
            If ModifyWindowStilesAndRails = "No" Or ModifyWindowStilesAndRails = "" Then
                If PanelStyle = "Wide Stiles" Then
                    GlassLeftSideOffset = GlassLeftRightInterlockOffset
                    GlassLeftInterlockOffset = GlassLeftRightInterlockOffset
                    GlassCenterLeftInterlockOffset = GlassLeftRightInterlockOffset
                    GlassCenterRightInterlockOffset = GlassLeftRightInterlockOffset
                    GlassRightInterlockOffset = GlassLeftRightInterlockOffset
                    GlassRightSideOffset = GlassLeftRightInterlockOffset
                Else
                    GlassLeftSideOffset = GlassLeftRightSideOffset
                    GlassLeftInterlockOffset = GlassLeftRightSideOffset
                    GlassCenterLeftInterlockOffset = GlassLeftRightSideOffset
                    GlassCenterRightInterlockOffset = GlassLeftRightSideOffset
                    GlassRightInterlockOffset = GlassLeftRightSideOffset
                    GlassRightSideOffset = GlassLeftRightSideOffset
                End If

                ' Head offsets also take GlassLeftRightSillOffset, because heads and sills share
                ' one base in this branch.
                GlassLeftHeadOffset = GlassLeftRightSillOffset
                GlassLeftSillOffset = GlassLeftRightSillOffset
                GlassCenterHeadOffset = GlassLeftRightSillOffset
                GlassCenterSillOffset = GlassLeftRightSillOffset
                GlassRightHeadOffset = GlassLeftRightSillOffset
                GlassRightSillOffset = GlassLeftRightSillOffset
            Else
                ' Modified: same per-edge rules as the hybrid branches, with the three bases in
                ' place of fixed numbers and no interlock sizes.
                If SashTopRailType(0) = "Standard Top Rail" Then
                    GlassLeftHeadOffset = GlassLeftRightSillOffset
                Else
                    GlassLeftHeadOffset = Sash1TopRailUnit(0)
                End If
                If SashTopRailType(1) = "Standard Top Rail" Then
                    GlassCenterHeadOffset = GlassLeftRightSillOffset
                Else
                    GlassCenterHeadOffset = Sash1TopRailUnit(1)
                End If
                If SashTopRailType(2) = "Standard Top Rail" Then
                    GlassRightHeadOffset = GlassLeftRightSillOffset
                Else
                    GlassRightHeadOffset = Sash1TopRailUnit(2)
                End If
                If SashBottomRailType(0) = "Standard Bottom Rail" Then
                    GlassLeftSillOffset = GlassLeftRightSillOffset
                Else
                    GlassLeftSillOffset = Sash1BottomRailUnit(0)
                End If
                If SashBottomRailType(1) = "Standard Bottom Rail" Then
                    GlassCenterSillOffset = GlassLeftRightSillOffset
                Else
                    GlassCenterSillOffset = Sash1BottomRailUnit(1)
                End If
                If SashBottomRailType(2) = "Standard Bottom Rail" Then
                    GlassRightSillOffset = GlassLeftRightSillOffset
                Else
                    GlassRightSillOffset = Sash1BottomRailUnit(2)
                End If
                ' Standard regular stiles take the regular base, the wide standard stile takes the
                ' wide base, and any other text takes the unit array value.
                If SashLeftStileType(0) = "Standard Left Regular Stile" Or SashLeftStileType(0) = "Standard Left Stile" Then
                    GlassLeftSideOffset = GlassLeftRightSideOffset
                ElseIf SashLeftStileType(0) = "Standard Left Wide Stile" Then
                    GlassLeftSideOffset = GlassLeftRightInterlockOffset
                Else
                    GlassLeftSideOffset = Sash1LeftStileUnit(0)
                End If
                If SashRightStileType(0) = "Standard Right Regular Stile" Or SashRightStileType(0) = "Standard Right Stile" Then
                    GlassLeftInterlockOffset = GlassLeftRightSideOffset
                ElseIf SashRightStileType(0) = "Standard Right Wide Stile" Then
                    GlassLeftInterlockOffset = GlassLeftRightInterlockOffset
                Else
                    GlassLeftInterlockOffset = Sash1RightStileUnit(0)
                End If

                If SashLeftStileType(1) = "Standard Left Regular Stile" Or SashLeftStileType(1) = "Standard Left Stile" Then
                    GlassCenterLeftInterlockOffset = GlassLeftRightSideOffset
                ElseIf SashLeftStileType(1) = "Standard Left Wide Stile" Then
                    GlassCenterLeftInterlockOffset = GlassLeftRightInterlockOffset
                Else
                    GlassCenterLeftInterlockOffset = Sash1LeftStileUnit(1)
                End If
                If SashRightStileType(1) = "Standard Right Regular Stile" Or SashRightStileType(1) = "Standard Right Stile" Then
                    GlassCenterRightInterlockOffset = GlassLeftRightSideOffset
                ElseIf SashRightStileType(1) = "Standard Right Wide Stile" Then
                    GlassCenterRightInterlockOffset = GlassLeftRightInterlockOffset
                Else
                    GlassCenterRightInterlockOffset = Sash1RightStileUnit(1)
                End If

                If SashLeftStileType(2) = "Standard Left Regular Stile" Or SashLeftStileType(2) = "Standard Left Stile" Then
                    GlassRightInterlockOffset = GlassLeftRightSideOffset
                ElseIf SashLeftStileType(2) = "Standard Left Wide Stile" Then
                    GlassRightInterlockOffset = GlassLeftRightInterlockOffset
                Else
                    GlassRightInterlockOffset = Sash1LeftStileUnit(2)
                End If

                If SashRightStileType(2) = "Standard Right Regular Stile" Or SashRightStileType(2) = "Standard Right Stile" Then
                    GlassRightSideOffset = GlassLeftRightSideOffset
                ElseIf SashRightStileType(2) = "Standard Right Wide Stile" Then
                    GlassRightSideOffset = GlassLeftRightInterlockOffset
                Else
                    GlassRightSideOffset = Sash1RightStileUnit(2)
                End If
            End If    ' End If ModifyWindowStiles
        End If

        ' With this Proportion Type, the parametric sizes the three glass widths from the
        ' Proportion value below.
        TripleSliderWindow.AddParameter("Proportion Type", "Glass Width")
        ' Proportion is the frame width minus both side frame offsets, both interlock sizes and
        ' the six vertical glass offsets (each less 0.5), divided by 3. Example: slider defaults
        ' with regular stiles and Width 100 give (100 - 2.25 - 0 - 6 × 2.484375) / 3 = 82.84375 /
        ' 3 ≈ 27.6146.
        TripleSliderWindow.AddParameter("Proportion", (SourceWindow.Width - SideFrameOffset - SideFrameOffset - LeftInterlockSize - RightInterlockSize - (GlassLeftSideOffset - 0.5 + (GlassLeftInterlockOffset - 0.5) + (GlassCenterLeftInterlockOffset - 0.5) + (GlassCenterRightInterlockOffset - 0.5) + (GlassRightInterlockOffset - 0.5) + (GlassRightSideOffset - 0.5))) / 3)

        ' Each head and sill parameter is the glass offset less 0.5 plus HeadSillFrameOffset.
        ' Example: Heritage Outswing defaults give 2.4375 - 0.5 + 1.125 = 3.0625.
        TripleSliderWindow.AddParameter("Glass Left Head Offset", GlassLeftHeadOffset - 0.5 + HeadSillFrameOffset)
        TripleSliderWindow.AddParameter("Glass Left Sill Offset", GlassLeftSillOffset - 0.5 + HeadSillFrameOffset)
        ' Outer side edges add SideFrameOffset, while interlock edges add half an interlock size,
        ' so the two edges meeting at one interlock together account for its full size.
        TripleSliderWindow.AddParameter("Glass Left Side Offset", GlassLeftSideOffset - 0.5 + SideFrameOffset)
        ' Example: Heritage Outswing with Wide Stiles gives 4.53125 - 0.5 + 1.0625 / 2 = 4.5625
        ' here, while its side edge gives 4.53125 - 0.5 + 1.1875 = 5.21875.
        TripleSliderWindow.AddParameter("Glass Left Interlock Offset", GlassLeftInterlockOffset - 0.5 + LeftInterlockSize / 2)

        TripleSliderWindow.AddParameter("Glass Center Head Offset", GlassCenterHeadOffset - 0.5 + HeadSillFrameOffset)
        TripleSliderWindow.AddParameter("Glass Center Sill Offset", GlassCenterSillOffset - 0.5 + HeadSillFrameOffset)
        ' The center sash's left edge uses LeftInterlockSize and its right edge
        ' RightInterlockSize, pairing with the interlock edges of the left and right sashes.
        TripleSliderWindow.AddParameter("Glass Center Left Interlock Offset", GlassCenterLeftInterlockOffset - 0.5 + LeftInterlockSize / 2)
        TripleSliderWindow.AddParameter("Glass Center Right Interlock Offset", GlassCenterRightInterlockOffset - 0.5 + RightInterlockSize / 2)

        TripleSliderWindow.AddParameter("Glass Right Head Offset", GlassRightHeadOffset - 0.5 + HeadSillFrameOffset)
        TripleSliderWindow.AddParameter("Glass Right Sill Offset", GlassRightSillOffset - 0.5 + HeadSillFrameOffset)
        ' The right sash mirrors the left: its outer side edge adds SideFrameOffset and its
        ' interlock edge adds half of RightInterlockSize.
        TripleSliderWindow.AddParameter("Glass Right Side Offset", GlassRightSideOffset - 0.5 + SideFrameOffset)
        TripleSliderWindow.AddParameter("Glass Right Interlock Offset", GlassRightInterlockOffset - 0.5 + RightInterlockSize / 2)

        ' Every daylight opening offset is the same 0.5 that was subtracted from each glass offset
        ' above.
        TripleSliderWindow.AddParameter("Daylight Opening Left Sill Offset from Glass", 0.5)
        TripleSliderWindow.AddParameter("Daylight Opening Left Side Offset from Glass", 0.5)
        TripleSliderWindow.AddParameter("Daylight Opening Left Interlock Offset from Glass", 0.5)
        TripleSliderWindow.AddParameter("Daylight Opening Left Head Offset from Glass", 0.5)
        TripleSliderWindow.AddParameter("Daylight Opening Center Sill Offset from Glass", 0.5)
        TripleSliderWindow.AddParameter("Daylight Opening Center Left Interlock Offset from Glass", 0.5)
        TripleSliderWindow.AddParameter("Daylight Opening Center Right Interlock Offset from Glass", 0.5)
        TripleSliderWindow.AddParameter("Daylight Opening Center Head Offset from Glass", 0.5)
        TripleSliderWindow.AddParameter("Daylight Opening Right Sill Offset from Glass", 0.5)
        TripleSliderWindow.AddParameter("Daylight Opening Right Interlock Offset from Glass", 0.5)
        TripleSliderWindow.AddParameter("Daylight Opening Right Side Offset from Glass", 0.5)
        TripleSliderWindow.AddParameter("Daylight Opening Right Head Offset from Glass", 0.5)

        ' Operation is always passed as "OOO", whatever WindowOperation was read.
        TripleSliderWindow.AddParameter("Operation", "OOO")

        ' The drawing and glass hand-over below run only when TripleSliderWindow is not Nothing;
        ' the grille and sub-unit steps after it run either way.
        If Not IsNothing(TripleSliderWindow) Then
            If Not IsNothing(TripleSliderWindow) Then

                Dim Layers As System.Collections.ArrayList
                Dim Primes As System.Collections.ArrayList
                Dim DrawObj As Object

                Layers = New ArrayList
                ' Existing glass is passed to the parametric only when there are exactly three
                ' pieces; any other count starts it with a new GlassList.
                If SourceWindow.glass.Count = 3 Then
                    TripleSliderWindow.glass = SourceWindow.glass
                Else
                    TripleSliderWindow.glass = New WeltaRia.GlassList()
                End If
                ' Layers starts empty. DrawMeLayers fills it through its argument and returns the
                ' primes, and both lists are then copied into SourceWindow.oPC, primes first.
                Primes = TripleSliderWindow.DrawMeLayers(Layers)

                ' Primes and layers are added one at a time as plain Objects.
                For Each DrawObj In Primes
                    SourceWindow.oPC.AddPrime(DrawObj)
                Next
                For Each DrawObj In Layers
                    SourceWindow.oPC.AddLayer(DrawObj)
                Next

                ' SourceWindow takes the parametric's glass list after drawing, so the shape,
                ' grille and sub-unit steps below all work on that list.
                SourceWindow.glass = TripleSliderWindow.glass

                ' When the Unit question reads "3 Sash in 1 Frame", every glass in the list gets
                ' the TWO_SQUARE_MULLION shape.
                Dim SashType As Object = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Sash in Transom Frame")
                If SashType = "3 Sash in 1 Frame" Then
                    For Each SourceGlass As WeltaRia.Glass In SourceWindow.glass
                        SourceGlass.GlassShape = WindowTypes.TWO_SQUARE_MULLION
                    Next

                End If


            End If
        End If

        ' The grille is reapplied and redrawn only when a pattern exists and its glass count
        ' differs from the window's; equal counts leave the grille untouched.
        If Not SourceWindow.Grillepattern Is Nothing AndAlso SourceWindow.glass.Count <> SourceWindow.Grillepattern.glass.Count Then
            SourceWindow.Grillepattern.glass = SourceWindow.glass
            SourceWindow.GrilleEngine.ApplyGrillePatternToWindow(SourceWindow, SourceWindow.Grillepattern)
            SourceWindow.Grillepattern.DrawMe()
        End If

        ' Sub-units are updated from glass by index, so glass i feeds sub-unit i.
        If Not SourceWindow.glass Is Nothing Then
            For GlassCount As Integer = 0 To SourceWindow.glass.Count - 1
                ' The count check sits inside the loop, so when the counts differ every update is
                ' skipped while the loop still runs over the glass.
                If SourceWindow.SubUnits.Count = SourceWindow.glass.Count Then
                    SharedLibrary.UpdateSubUnitFromGlass(SourceWindow.SubUnits(GlassCount), SourceWindow.glass(GlassCount))
                End If
            Next
        End If

    End Sub


End Class
