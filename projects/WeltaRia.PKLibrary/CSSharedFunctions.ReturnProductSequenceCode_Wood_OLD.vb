' Chooses a production sequence code string for a wood window or door unit from its parent
' window's product name, series, model answer, unit type, shape flags and assigned production
' line. Every input is read up front, and then exactly one of two branches runs. Most units get a
' numbered code such as "130-Radius". Non-complementary units of the one collection named in the
' second branch get a V-prefixed code keyed by frame style, hinging and frame type. A final
' glass-only check overrides either branch, and a name or style with no matching Case leaves the
' result empty.
Imports System.Math
Imports WeltaRia

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "Obsolete"

    ' *** OBSOLETE. Use ReturnProductSequenceCode_Wood ***
    Private Shared Function ReturnProductSequenceCode_Wood_OLD(ByVal Common As WeltaRia.VSACommon, ByVal oWindow As WeltaRia.Window) As Object
        ' Each flag is computed once from the parent window, even when the branch chosen never
        ' reads it, so the Select blocks below only test Booleans.
        Dim mBoolIsRadiusHead, mBoolIsGeometric, mBoolIsFSCExteriorDoor, mBoolIsFSCSwingingDoorTransom, mBoolIsFSCSlidingDoor, mBoolIsFSCSlidingDoorTransom As Boolean
        ' Argument array for the late-bound library call; the callee receives its elements by
        ' position, window first and then the "Unit" section name.
        Dim FunctionArguments() As Object
        ' Starts empty so that an unmatched product name or frame style returns an empty string
        ' rather than Nothing.
        Dim sProdSeqCode As String = ""
        Dim strUnitType, strName, strSeriesName, strProductionLines, strTemp As String

        ' The passed window is replaced here, so every question answer, flag and the product name
        ' below come from the window this call returns rather than the one the caller supplied.
        oWindow = CSSharedFunctions.GetParentWindow(oWindow, WeltaRia.SubUnitTypes.None)
        strSeriesName = oWindow.SeriesName.ToString
        ' Both Select Case blocks match this name by exact string, so "Awnings" and "Casement" are
        ' separate spellings that land in different cases.
        strName = CustomString("ReturnWindowProductName", Nothing, oWindow)

        ' The unit type is read only for the closing glass-only check.
        strUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")

        ' For field-service units the "Replacement Item" answer takes the place of the unit type,
        ' so the glass-only check tests that answer instead.
        If CC_IsFieldService(oWindow) Then
            strUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item", True, "")
        End If

        ' The model answer is only used in the first branch, to route casements and hung or slider
        ' units by exact model or by keyword.
        strTemp = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")

        mBoolIsRadiusHead = CC_IsRadiusHead(oWindow)
        mBoolIsGeometric = CC_IsGeometric(oWindow)
        mBoolIsFSCExteriorDoor = CC_IsFSCExteriorDoor(oWindow)
        mBoolIsFSCSwingingDoorTransom = CC_IsFSCSwingingDoorTransom(oWindow)
        mBoolIsFSCSlidingDoor = CC_IsFSCSlidingDoor(oWindow)
        mBoolIsFSCSlidingDoorTransom = CC_IsFSCSlidingDoorTransom(oWindow)


        ' ReDim with upper bound 1 gives two elements, indices 0 and 1.
        ReDim FunctionArguments(1)
        FunctionArguments(0) = oWindow
        FunctionArguments(1) = "Unit"
        ' The production line name returned here only matters for the door transom case, where it
        ' picks the base code by exact string match.
        strProductionLines = CStr(oWindow.LibraryObject.RunPKLibraryClassFunction( _
           1029, "BillOfMaterials_Routings_AssemblyInstructions", "GetProductionLine_Units_Wood", FunctionArguments))

        ' The ElseIf below tests the exact complement of this condition, so exactly one of the two
        ' branches runs.
        If strSeriesName <> "VistaLuxe Collection" OrElse CC_IsComplementaryProducts(oWindow) Then
            Select Case strName
                ' The base code depends on the series, then shape overrides it before the model
                ' check. For example, a geometric push-out casement ends with 130 because the
                ' shape test comes first in the If/ElseIf chain.
                Case "Casement", "Awnings", "Casement/Awning Picture", "Casement/Awning Transom", "French Casement"
                    If strSeriesName = "Ultra Series" Then
                        sProdSeqCode = "110-Ultra Casements"
                    Else
                        sProdSeqCode = "100-Heritage Casements"
                    End If
                    If mBoolIsRadiusHead Or mBoolIsGeometric Then
                        sProdSeqCode = "130-Radius"
                    ElseIf strTemp.Contains("Push Out") Then
                        sProdSeqCode = "180-Push Out Casements"
                    End If
                ' These always start at 190, and only a radius or geometric shape changes them, to
                ' 130.
                Case "Tilt-Turn", "Inswing Casement", "Inswing French Casement"
                    sProdSeqCode = "190-Specialty Windows"
                    If mBoolIsRadiusHead Or mBoolIsGeometric Then
                        sProdSeqCode = "130-Radius"
                    End If
                ' All hung and slider names start at 200. Shape wins first, then the model checks
                ' run in order, so a model matching both the specialty keyword and the 140 keyword
                ' gets 190.
                Case "Double Hung", "Single Hung", "Pocket Window", "Sash Kits", "Double/Single Hung Studio", "Double/Single Hung Transom", "Double Hung Studio", "Double Hung Transom", "Single Hung Studio", "Single Hung Transom", "Sliders", "Double Slider", "Single Slider", "Triple Sliders", "Picture Sliders", "Single Sliding Window", "Double Sliding Window", "Triple Sliding Window", "Quad Sliding Window"
                    sProdSeqCode = "200-Double Hung"
                    If mBoolIsRadiusHead Or mBoolIsGeometric Or strName = "Sliding Door Transom" Then
                        sProdSeqCode = "130-Radius"
                    ElseIf strTemp = "Old World Classic" Or strTemp.Contains("Magnum") Then
                        sProdSeqCode = "190-Specialty Windows"
                    ElseIf strTemp.Contains("Majesta") Then
                        sProdSeqCode = "140-Majesta Double Hung"
                    End If
                ' The component-door flag is checked before shape, so a radius door with that flag
                ' keeps 121; only the non-flag path can become 130.
                Case "Exterior Swinging Door", "Commercial Swinging Door"
                    If mBoolIsFSCExteriorDoor Then
                        sProdSeqCode = "121-Swing Doors (Forgent Comp)"
                    Else
                        sProdSeqCode = "120-Swing Doors" 'Exterior Stock Door
                        If mBoolIsRadiusHead Or mBoolIsGeometric Then
                            sProdSeqCode = "130-Radius"
                        End If
                    End If
                ' The base code comes from the production line name, and any unlisted line falls
                ' to the 120 transom code. Shape then overrides whatever the line chose. For
                ' example, a radius transom on the casement line ends as 130, or 131 when either
                ' component transom flag is set.
                Case "Swinging Door Transom", "Sliding Door Transom"
                    If strProductionLines = "Radius and Direct Set Assembly" Then
                        If mBoolIsFSCSlidingDoorTransom Or mBoolIsFSCSwingingDoorTransom Then
                            sProdSeqCode = "126-Direct Sets (Forgent Comp)"
                        Else
                            sProdSeqCode = "125-Direct Sets"
                        End If
                    ElseIf strProductionLines = "Casement Assembly" Then
                        If strSeriesName = "Ultra Series" Then
                            sProdSeqCode = "110-Ultra Casements"
                        Else
                            sProdSeqCode = "100-Heritage Casements"
                        End If
                    ElseIf strProductionLines = "Casement Push Out Assembly" Then
                        sProdSeqCode = "180-Push Out Casements"
                    ElseIf strProductionLines = "Double Hung Assembly" Then
                        sProdSeqCode = "200-Double Hung"
                    Else
                        sProdSeqCode = "120-Swing Door Transoms"
                    End If
                    If mBoolIsRadiusHead Or mBoolIsGeometric Then
                        If mBoolIsFSCSlidingDoorTransom Or mBoolIsFSCSwingingDoorTransom Then
                            sProdSeqCode = "131-Radius (Forgent Comp)"
                        Else
                            sProdSeqCode = "130-Radius"
                        End If
                    End If
                ' Only the component flag matters for sliding doors; shape flags are ignored.
                Case "Sliding Door", "SingleSlidingDoor", "DoubleSlidingDoor", "TripleSlidingDoor", "QuadSlidingDoor"
                    If mBoolIsFSCSlidingDoor Then
                        sProdSeqCode = "171-Sliding Doors (Forgent Comp)" 'FSC Stock Sliding Door
                    Else
                        sProdSeqCode = "170-Sliding Doors" 'Sliding Door
                    End If
                ' Folding, lift-and-slide and multi-slide units get fixed codes whatever the flags
                ' or model say.
                Case "Folding Door", "Folding Window"
                    sProdSeqCode = "160-Folding Doors"
                Case "Lift and Slide Door"
                    sProdSeqCode = "150-Terraspan Lift & Slide Doors"
                Case "Multi Slide Door"
                    sProdSeqCode = "210-Multi Slide Doors"
            End Select
        ElseIf strSeriesName = "VistaLuxe Collection" AndAlso _
            Not CC_IsComplementaryProducts(oWindow) Then
            'New VistaLuxe Collection Code Is Below
            Dim strFrameStyle As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Style", True, "")
            ' A hinging answer of exactly "S" selects the stationary codes; any other value, empty
            ' included, selects the operating codes.
            Dim strHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True, "")
            ' Frame type is read only for swinging door transoms.
            Dim strFrameType As String
            Select Case strName
                ' Direct set codes depend on frame style alone, and plain "Accent" has no case
                ' here, so it leaves the code empty.
                Case "Direct Set", "Direct Set Corner Units"
                    Select Case strFrameStyle
                        Case "Accent Match Casement/Awning"
                            sProdSeqCode = "V860 Direct Set Accent Match Casement/Awning"
                        Case "Accent Match Door"
                            '"Accent Match Door" previuosly "Accent match Door (Flush)"
                            sProdSeqCode = "V861 Direct Set Accent Match Door"
                        Case "Accent Plus"
                            sProdSeqCode = "V862 Direct Set Accent Plus"
                        Case "Accent 2.0"
                            sProdSeqCode = "V800 Direct Set Accent 2.0"
                        Case "Flush"
                            sProdSeqCode = "V825 Direct Set Flush"
                    End Select

                ' Awnings and casements share one pattern: hinging picks the operating or
                ' stationary table, then frame style picks the code within it.
                Case "Awnings"
                    If strHinging <> "S" Then
                        Select Case strFrameStyle
                            Case "Accent"
                                sProdSeqCode = "V863 Awning Accent"
                            Case "Accent Plus"
                                sProdSeqCode = "V864 Awning Accent Plus"
                            Case "Accent 2.0"
                                sProdSeqCode = "V810 Awning Accent 2.0"
                            Case "Flush"
                                sProdSeqCode = "V835 Awning Flush"
                        End Select

                    Else
                        Select Case strFrameStyle
                            Case "Accent"
                                sProdSeqCode = "V865 Stationary Awning Accent"
                            Case "Accent Plus"
                                sProdSeqCode = "V866 Stationary Awning Accent Plus"
                            Case "Accent 2.0"
                                sProdSeqCode = "V820 Stationary Awning Accent 2.0"
                            Case "Flush"
                                sProdSeqCode = "V845 Stationary Awning Flush"
                        End Select

                    End If

                Case "Casement"
                    If strHinging <> "S" Then
                        Select Case strFrameStyle
                            Case "Accent"
                                sProdSeqCode = "V867 Casement Accent"
                            Case "Accent Plus"
                                sProdSeqCode = "V868 Casement Accent Plus"
                            Case "Accent 2.0"
                                sProdSeqCode = "V805 Casement Accent 2.0"
                            Case "Flush"
                                sProdSeqCode = "V830 Casement Flush"
                        End Select

                    Else
                        Select Case strFrameStyle
                            Case "Accent"
                                sProdSeqCode = "V869 Stationary Casement Accent"
                            Case "Accent Plus"
                                sProdSeqCode = "V870 Stationary Casement Accent Plus"
                            Case "Accent 2.0"
                                sProdSeqCode = "V815 Stationary Casement Accent 2.0"
                            Case "Flush"
                                sProdSeqCode = "V840 Stationary Casement Flush"
                        End Select

                    End If
                ' Door styles include "Universal for Accent/Flush" and plain "Accent", unlike the
                ' direct set list.
                Case "Exterior Swinging Door"
                    Select Case strFrameStyle
                        Case "Universal for Accent/Flush"
                            sProdSeqCode = "V871 Swing Door Universal for Accent/Flush"
                        Case "Accent Plus"
                            sProdSeqCode = "V872 Swing Door Accent Plus"
                        Case "Accent 2.0"
                            sProdSeqCode = "V852 Swing Door Accent 2.0"
                        Case "Accent"
                            sProdSeqCode = "V873 Swing Door Accent"
                        Case "Flush"
                            sProdSeqCode = "V856 Swing Door Flush"
                    End Select
                Case "Swinging Door Transom"
                    ' Door transoms are split by frame type first. "Direct Set" reuses the direct
                    ' set unit codes, "Sash Set" gets the door transom codes, and any other frame
                    ' type leaves the code empty.
                    strFrameType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")
                    Select Case strFrameType
                        Case "Direct Set"
                            Select Case strFrameStyle
                                Case "Accent Match Casement/Awning"
                                    sProdSeqCode = "V860 Direct Set Accent Match Casement/Awning"
                                Case "Accent Match Door"
                                    '"Accent Match Door" previuosly "Accent match Door (Flush)"
                                    sProdSeqCode = "V861 Direct Set Accent Match Door"
                                Case "Accent Plus"
                                    sProdSeqCode = "V862 Direct Set Accent Plus"
                                Case "Accent 2.0"
                                    sProdSeqCode = "V800 Direct Set Accent 2.0"
                                Case "Flush"
                                    sProdSeqCode = "V825 Direct Set Flush"
                            End Select
                        Case "Sash Set"
                            Select Case strFrameStyle
                                Case "Universal for Accent/Flush"
                                    sProdSeqCode = "V850 Door Transom Sash Set Universal for Accent/Flush"
                                Case "Accent Plus"
                                    sProdSeqCode = "V874 Door Transom Sash Set Accent Plus"
                                Case "Accent 2.0"
                                    sProdSeqCode = "V854 Door Transom Sash Set Accent 2.0"
                                Case "Accent"
                                    sProdSeqCode = "V875 Door Transom Sash Set Accent"
                                Case "Flush"
                                    sProdSeqCode = "V858 Door Transom Sash Set Flush"
                            End Select
                    End Select
                ' Multi-slide doors get the same code in both branches, so series does not change
                ' their sequence.
                Case "Multi Slide Door"
                    sProdSeqCode = "210-Multi Slide Doors"
            End Select
        End If


        ' Runs after both branches and replaces whatever they chose. For example, a glass-only
        ' order on a Double Hung unit returns "300-Loose Glass" instead of "200-Double Hung".
        If strUnitType = "Glass Only" Then
            sProdSeqCode = "300-Loose Glass"
        End If
        If sProdSeqCode = "" Then
            sProdSeqCode = ""
        End If


        ' The code is returned as a String inside the Object return type, empty when nothing
        ' matched.
        Return sProdSeqCode

    End Function

#End Region

End Class
