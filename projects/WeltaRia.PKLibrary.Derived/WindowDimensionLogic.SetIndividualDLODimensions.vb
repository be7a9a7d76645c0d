' Sets the value, visibility and lock state of per-glass daylight-opening and grille size
' dimensions on every window of a windowset, and runs the checks that happen before a window
' dimension changes. The two Set routines walk each window and each of its glass sub-units and
' work out a grow-size flag from the unit type, the windowset's GrowSize setting and the Enter By
' answer. They then fill the sizes from the glass, or write -1, and show, hide and lock the
' dimensions. BeforeWindowDimensionChangeLogic runs product-specific handlers, some through
' library class functions, around the base class version. For folding and multi-slide units, it
' keeps frame sizes and individual panel sizes in step using a shared width divisor and offset.
Imports WeltaRia


Partial Public Class WindowDimensionLogic
    Inherits NonCS_DimensionLogic

    Private Sub SetIndividualDLODimensions(ByVal windowset As AWindowset)
        For Each win As Window In windowset.Windows
            For Each dlo As AWindow In CommonConstants.FindSubUnits(win, "Glass")
                Dim dlo_w As Dimension = Nothing
                Dim dlo_h As Dimension = Nothing
                ' The window's Modify By dimension is read for each glass sub-unit, while the
                ' daylight-opening width and height come from the sub-unit itself, so each glass
                ' has its own pair.
                Dim dlo_Modify As Dimension = win.Dimensions("Modify By")
                dlo_w = dlo.Dimensions("Daylight Opening Width")
                dlo_h = dlo.Dimensions("Daylight Opening Height")

                Dim WindowUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, "Unit", "Unit Type", True, "")
                Dim ScreenType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, "Hardware-Accessories", "Screen", True, "")
                Dim IsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(win)
                Dim IsCasement As Boolean = CSSharedFunctions.CC_IsCasement(win)
                Dim IsDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(win)
                Dim IsSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(win)
                Dim IsMultiSlide As Boolean = CSSharedFunctions.CC_IsMultiSlide(win)
                Dim IsLiftAndSlide As Boolean = CSSharedFunctions.CC_IsLiftandSlide(win)
                Dim IsPocketWindow As Boolean = CSSharedFunctions.CC_IsPocketWindow(win)
                Dim lSeriesName As String = win.SeriesName

                Dim AbleToUseAnswers As Boolean = False

                ' AbleToUseAnswers is True from here on, so the value block below depends only on
                ' whether the sub-unit has glass.
                AbleToUseAnswers = True

                Dim GrowSize As Boolean = False
                ' Only Sash Only, Glass Only and Grille Only units can grow to a daylight-opening
                ' size, and only when the windowset has GrowSize turned on.
                Select Case WindowUnitType
                    Case "Sash Only", "Glass Only", "Grille Only"
                        If AbleToUseAnswers And windowset.GrowSize Then
                            GrowSize = True
                        End If
                    Case Else
                End Select

                Dim enterbydimension As Dimension = win.Dimensions("Enter By")
                ' The Daylight Opening Size answer is shown before the current Enter By answer is
                ' checked. If showing it depended on that check, the answer would stay hidden
                ' until it was already chosen. Pocket windows skip this answer.
                If Not IsPocketWindow AndAlso enterbydimension IsNot Nothing AndAlso enterbydimension.Answers("Daylight Opening Size") IsNot Nothing Then
                    If GrowSize Then enterbydimension.Answers("Daylight Opening Size").Visible = True
                End If

                ' The maintain-frame-height variant is offered only for hung and pocket units
                ' whose Sash Split value is negative.
                If IsDoubleHung Or IsSingleHung Or IsPocketWindow Then
                    Dim SashSplitDimension As Dimension = win.Dimensions("Sash Split")
                    If SashSplitDimension IsNot Nothing Then
                        If SashSplitDimension.Value < 0 Then
                            If enterbydimension IsNot Nothing AndAlso enterbydimension.Answers("Daylight Opening Size (Maintain Frame Height)") IsNot Nothing Then
                                If GrowSize Then enterbydimension.Answers("Daylight Opening Size (Maintain Frame Height)").Visible = True
                            End If
                        End If
                    End If
                End If

                ' From here on, GrowSize also requires that Enter By exists, has an answer, and
                ' that the answer's backend name contains Daylight Opening Size. This covers both
                ' the plain and the maintain-frame-height variants.
                If enterbydimension Is Nothing OrElse enterbydimension.CurrentAnswer Is Nothing OrElse Not enterbydimension.CurrentAnswerBackendName.Contains("Daylight Opening Size") Then GrowSize = False

                ' The sizes come from the first glass item's DOWidth and DOHeight. A sub-unit with
                ' no glass gets -1 in both dimensions.
                If (GrowSize Or AbleToUseAnswers) AndAlso (dlo.glass.Count > 0) Then

                    If dlo_w IsNot Nothing Then dlo_w.Value = dlo.glass.Item(0).DOWidth
                    If dlo_h IsNot Nothing Then dlo_h.Value = dlo.glass.Item(0).DOHeight

                Else
                    If dlo_w IsNot Nothing Then dlo_w.Value = -1
                    If dlo_h IsNot Nothing Then dlo_h.Value = -1

                End If

                ' When growing, both DLO dimensions are shown. When not growing, they are hidden,
                ' but their values set above are kept.
                If GrowSize Then
                    If dlo_w IsNot Nothing Then dlo_w.Visible = True
                    If dlo_h IsNot Nothing Then dlo_h.Visible = True
                    If windowset.GrowSize Then
                        Dim widthDimension = win.Dimensions("Call Width")
                        ' Width is locked when a positive Call Width is answered, unless Enter By
                        ' is the maintain-frame-height variant, which leaves width editable. For
                        ' example, a Call Width of 36 with plain Daylight Opening Size locks
                        ' width, but with the maintain-frame-height variant it stays unlocked.
                        ' With no positive Call Width, width is unlocked.
                        If widthDimension IsNot Nothing AndAlso Not widthDimension.CurrentAnswer Is Nothing AndAlso widthDimension.CurrentAnswer.FloatValue > 0.0F Then
                            If enterbydimension IsNot Nothing AndAlso enterbydimension.CurrentAnswer IsNot Nothing AndAlso enterbydimension.CurrentAnswerBackendName = "Daylight Opening Size (Maintain Frame Height)" Then
                                If dlo_w IsNot Nothing Then dlo_w.Locked = False
                            Else
                                If dlo_w IsNot Nothing Then dlo_w.Locked = True
                            End If
                        Else
                            If dlo_w IsNot Nothing Then dlo_w.Locked = False
                        End If

                        Dim HT = win.Dimensions("Call Height")
                        ' Height has no exception for the Enter By variant: any positive Call
                        ' Height locks it, and otherwise it is unlocked.
                        If HT IsNot Nothing AndAlso Not HT.CurrentAnswer Is Nothing AndAlso HT.CurrentAnswer.FloatValue > 0.0F Then
                            If dlo_h IsNot Nothing Then dlo_h.Locked = True
                        Else
                            If dlo_h IsNot Nothing Then dlo_h.Locked = False
                        End If
                    End If

                Else
                    If dlo_w IsNot Nothing Then dlo_w.Visible = False
                    If dlo_h IsNot Nothing Then dlo_h.Visible = False

                End If
            Next dlo
        Next win

    End Sub

    Private Sub SetIndividualGrilleDimensions(ByVal windowset As AWindowset)
        For Each win As Window In windowset.Windows
            For Each dlo As AWindow In CommonConstants.FindSubUnits(win, "Glass")
                Dim HasGrilleDivision As Boolean = False
                ' Grille division needs the window's grille app GAI to be 5, a nonzero GPI, and a
                ' first glass item whose Grille Division Type has an answer other than None.
                If win.Grilleapp IsNot Nothing AndAlso win.Grillepattern IsNot Nothing _
                    AndAlso win.Grilleapp.GAI = 5 AndAlso win.Grillepattern.GPI <> 0 _
                    AndAlso dlo.glass.Count > 0 AndAlso dlo.glass.Item(0).Questions("Grille Division Type") IsNot Nothing AndAlso dlo.glass.Item(0).Questions("Grille Division Type").CurrentAnswer IsNot Nothing AndAlso dlo.glass.Item(0).Questions("Grille Division Type").CurrentAnswerBackendName <> "None" Then
                    HasGrilleDivision = True
                End If

                Dim Grill_w As Dimension = dlo.Dimensions("Grille Width")
                Dim Grill_h As Dimension = dlo.Dimensions("Grille Height")

                Dim WindowUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, "Unit", "Unit Type", True, "")
                Dim ScreenType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, "Hardware-Accessories", "Screen", True, "")
                Dim IsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(win)
                Dim IsCasement As Boolean = CSSharedFunctions.CC_IsCasement(win)
                Dim IsDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(win)
                Dim IsSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(win)
                Dim lSeriesName As String = win.SeriesName

                Dim AbleToUseAnswers As Boolean = False

                ' Grille sizes are usable only on rectangular sliding doors or casements with
                ' grille division and with glass on the window itself.
                If win.glass.Count > 0 Then
                    If HasGrilleDivision AndAlso win.Shape = WindowTypes.Rectangular AndAlso (IsSlidingDoor Or IsCasement) Then AbleToUseAnswers = True

                End If

                Dim GrowSize As Boolean = False
                ' Unlike the DLO routine, only the Grille Only unit type can grow here.
                If AbleToUseAnswers And WindowUnitType = "Grille Only" And windowset.GrowSize Then GrowSize = True

                Dim enterbydimension As Dimension = win.Dimensions("Enter By")

                If enterbydimension IsNot Nothing Then

                    If enterbydimension.Answers("Grille Size") IsNot Nothing Then

                        If GrowSize Then enterbydimension.Answers("Grille Size").Visible = True

                    End If


                    ' Pocket windows are not included here, unlike the DLO routine. The
                    ' maintain-frame-height grille answer is shown only for hung units with a
                    ' negative Sash Split.
                    If IsDoubleHung Or IsSingleHung Then
                        Dim SashSplitDimension As Dimension = win.Dimensions("Sash Split")

                        If SashSplitDimension IsNot Nothing Then
                            If SashSplitDimension.Value < 0 Then

                                If enterbydimension.Answers("Grille Size (Maintain Frame Height)") IsNot Nothing Then
                                    If GrowSize Then enterbydimension.Answers("Grille Size (Maintain Frame Height)").Visible = True
                                End If

                            End If

                        End If

                    End If

                    ' This check sits inside the Enter By null test, so when Enter By is missing
                    ' GrowSize keeps the value it got from the unit type and windowset.
                    If enterbydimension.CurrentAnswer Is Nothing OrElse Not enterbydimension.CurrentAnswerBackendName.Contains("Grille Size") Then GrowSize = False

                End If


                If (GrowSize Or AbleToUseAnswers) AndAlso (dlo.glass.Count > 0) Then


                    ' Surround offsets for the grille come from a library class function that is
                    ' given the glass sub-unit.
                    Dim GLA As CompSettings = CType(LibraryObject.RunPKLibraryClassFunction(1008, "GrilleAppQuestionFiltering_Grids", "GetCompSettings_GrilleSurround", New Object() {dlo}), CompSettings)

                    ' The grille size is the glass sub-unit's size plus the surround offsets. For
                    ' example, a width of 30 with left and right offsets of 0.5 each gives 31.
                    ' With no glass, or when the sizes cannot be used, both grille dimensions are
                    ' set to -1.
                    If Grill_w IsNot Nothing Then Grill_w.Value = dlo.Width + GLA.LeftSideO + GLA.RightSideO
                    If Grill_h IsNot Nothing Then Grill_h.Value = dlo.Height + GLA.HeadO + GLA.SillO

                Else

                    If Grill_w IsNot Nothing Then Grill_w.Value = -1
                    If Grill_h IsNot Nothing Then Grill_h.Value = -1
                End If

                If GrowSize Then
                    If Grill_w IsNot Nothing Then Grill_w.Visible = True
                    If Grill_h IsNot Nothing Then Grill_h.Visible = True

                    If windowset.GrowSize Then
                        ' HT is reused for Call Width and then Call Height. The lock rules match
                        ' the DLO routine, with the maintain-frame-height grille answer as the
                        ' width exception.
                        Dim HT = win.Dimensions("Call Width")
                        If HT IsNot Nothing AndAlso Not HT.CurrentAnswer Is Nothing AndAlso HT.CurrentAnswer.FloatValue > 0.0F Then
                            If enterbydimension IsNot Nothing AndAlso enterbydimension.CurrentAnswer IsNot Nothing AndAlso enterbydimension.CurrentAnswerBackendName = "Grille Size (Maintain Frame Height)" Then
                                If Grill_w IsNot Nothing Then Grill_w.Locked = False
                            Else
                                If Grill_w IsNot Nothing Then Grill_w.Locked = True
                            End If
                        Else
                            If Grill_w IsNot Nothing Then Grill_w.Locked = False
                        End If

                        HT = win.Dimensions("Call Height")
                        If HT IsNot Nothing AndAlso Not HT.CurrentAnswer Is Nothing AndAlso HT.CurrentAnswer.FloatValue > 0.0F Then
                            If Grill_h IsNot Nothing Then Grill_h.Locked = True
                        Else
                            If Grill_h IsNot Nothing Then Grill_h.Locked = False
                        End If

                    End If
                Else
                    If Grill_w IsNot Nothing Then Grill_w.Visible = False
                    If Grill_h IsNot Nothing Then Grill_h.Visible = False
                End If
            Next dlo
        Next win

    End Sub

    Public Overrides Sub BeforeWindowDimensionChangeLogic(ByVal NewDimension As Dimension, ByVal OldDimension As Dimension, ByVal window As AWindow)

        ' In master-detail entry on a growing windowset, an answered Frame Height change is undone
        ' by restoring the old value. This happens first, so every later handler sees the restored
        ' value.
        If window.ProductConfiguration = ProductConfigurations.MasterDetailEntry AndAlso NewDimension.BackendName = "Frame Height" AndAlso NewDimension.AnsweredBy <> AnsweredBy.NotAnswered AndAlso window.ParentWindowset IsNot Nothing AndAlso window.ParentWindowset.GrowSize Then  'replace frame height on changes for master detail entry
            NewDimension.Value = OldDimension.Value
        End If

        ' Bow/bay units sync call sizes across their windows. Lift-and-slide doors that are
        ' neither folding nor multi-slide go to a library handler. The two branches never both
        ' run.
        If BB_IsBowBay(window) Then 'For Bay and bow width's span multiple windows and the change in one must reflect in all
            BB_SyncCallSizeValues(NewDimension, OldDimension, window)
        ElseIf window.ProductType = ProductTypes.LiftandSlideDoor And Not CSSharedFunctions.CC_IsFoldingDoorOrWindow(window) And Not CSSharedFunctions.CC_IsMultiSlide(window) Then
            LibraryObject.RunPKLibraryClassFunction(1010, "WindowDimensionFiltering_LiftAndSlide", "LiftAndSlide_BeforeWindowDimensionChangeLogic", New Object() {NewDimension, OldDimension, window})
        End If

        BeforeWindowDimensionChangeLogic_IndividualPanelDimension(NewDimension, OldDimension, window) 'Service V 2.5 comparability

        ' The additional-dimension handler runs only for two named users on a dev server.
        If CSSharedFunctions.CC_IsUserOnDevServer(window) AndAlso UserObject IsNot Nothing AndAlso (UserObject.UserName = "devuser1" Or UserObject.UserName = "devuser2") Then
            BeforeWindowDimensionChangeLogic_AdditionalDimensions(NewDimension, OldDimension, window)
        End If

        ' Stile and rail products pick the copy or the regular panel-style handler depending on
        ' whether dimensions are unlocked.
        If window.ProductType.ToString.Contains("StileAndRail") = True Then
            Dim UnlockPanelStyle As Boolean = CSSharedFunctions.CC_IsUnlockDimensions(window)
            If UnlockPanelStyle Then
                LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "BeforeWindowDimensionChangeLogic_SnR_Copy", New Object() {NewDimension, OldDimension, window})
            Else
                LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "BeforeWindowDimensionChangeLogic_SnR", New Object() {NewDimension, OldDimension, window})
            End If
        End If

        ' DLO radius validation runs before the base class logic. Stile and rail panel dimensions
        ' are updated after it, so they reflect any changes the base makes.
        ValidateDLORadiusDimensions(NewDimension, OldDimension, window)
        MyBase.BeforeWindowDimensionChangeLogic(NewDimension, OldDimension, window)

        UpdateStileAndRailPanelDimensions(window)
    End Sub
#Region "Dimension on the call"

    ''' <summary>
    ''' Only folding and multi-slide units are handled. Each case writes the matching partner
    ''' dimension, so a frame size and its panel size convert back and forth with the same divisor
    ''' and offsets.
    ''' </summary>
    Private Sub BeforeWindowDimensionChangeLogic_IndividualPanelDimension(ByVal NewDimension As Dimension, ByVal OldDimension As Dimension, ByVal window As AWindow)
        If CSSharedFunctions.CC_IsFoldingDoorOrWindow(window) OrElse CSSharedFunctions.CC_IsMultiSlide(window) Then
            Dim tempDimension As Dimension = Nothing

            Select Case NewDimension.BackendName
                Case "Frame Width"
                    Dim DoorWidthoffset As Single
                    Dim IndividualWidthofDoor As Single = GetIndividualPanelWidthDivisor(window, DoorWidthoffset)
                    tempDimension = window.Dimensions("Individual Panel Width")
                    ' Panel width is the frame width minus the offset, divided by the divisor. For
                    ' example, 3 panels with pockets on both sides give a divisor of 5, and with
                    ' an offset of 2 a frame width of 152 gives (152 - 2) / 5 = 30.
                    If tempDimension IsNot Nothing Then tempDimension.Value = (NewDimension.Value - DoorWidthoffset) / IndividualWidthofDoor

                Case "Frame Height"
                    Dim HeightOnTop As Single
                    Dim HeightOffsst As Single
                    GetFrameWidthHeightAddonToStandard(window, HeightOnTop, HeightOffsst)
                    tempDimension = window.Dimensions("Individual Panel Height")
                    ' Panel height is the frame height minus the height offset from
                    ' GetFrameWidthHeightAddonToStandard. The reverse case adds the same offset
                    ' back.
                    If tempDimension IsNot Nothing Then tempDimension.Value = NewDimension.Value - HeightOffsst

                Case "Individual Panel Width"
                    Dim widthOffset As Single
                    Dim IndividualWidthofDoor As Single = GetIndividualPanelWidthDivisor(window, widthOffset)
                    tempDimension = window.Dimensions("Frame Width")
                    ' The frame width is rebuilt from the same offset and panel count used in
                    ' the frame-width case.
                    If tempDimension IsNot Nothing Then tempDimension.Value = NewDimension.Value * IndividualWidthofDoor + widthOffset

                Case "Individual Panel Height"
                    Dim HeightOnTop As Single
                    Dim HeightOffsst As Single
                    GetFrameWidthHeightAddonToStandard(window, HeightOnTop, HeightOffsst)
                    tempDimension = window.Dimensions("Frame Height")
                    If tempDimension IsNot Nothing Then tempDimension.Value = NewDimension.Value + HeightOffsst
                Case Else
            End Select

        End If
    End Sub

    ''' <summary>
    ''' The number of panel widths a folding door's or multi-slide's frame width holds, pockets
    ''' included, and (in DoorWidthoffset) the frame's width offset.
    ''' </summary>
    Private Function GetIndividualPanelWidthDivisor(ByVal window As AWindow, ByRef DoorWidthoffset As Single) As Single
        Dim IndividualWidthofDoor As Single
        Dim panelscount As Single = 1.0F
        ' The panel count defaults to 1 when the windowset or its Number of Panels Wide question
        ' is missing.
        If window.ParentWindowset IsNot Nothing AndAlso window.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then panelscount = window.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
        IndividualWidthofDoor = panelscount
        If CSSharedFunctions.CC_IsFoldingDoorOrWindow(window) Then
            ' For folding units, only the offset is set and the divisor stays equal to the panel
            ' count.
            GetFrameWidthHeightAddonToStandard_FoldingDoorWidthOffset(window, DoorWidthoffset)
        ElseIf CSSharedFunctions.CC_IsMultiSlide(window) Then
            GetFrameWidthHeightAddonToStandard_MultiSlideDoorWidthOffset(window, DoorWidthoffset)
            ' For multi-slide units, each pocket side adds one panel width to the divisor: two for
            ' pockets on both sides and one for a single left or right pocket.
            Dim pockettype As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Pocket", True, "")
            Select Case pockettype
                Case "Pocket on Both Sides"
                    IndividualWidthofDoor += 2
                Case "Pocket on Left - OSV", "Pocket on Right - OSV"
                    IndividualWidthofDoor += 1
                Case Else
            End Select
        End If
        Return IndividualWidthofDoor
    End Function
#End Region
End Class
