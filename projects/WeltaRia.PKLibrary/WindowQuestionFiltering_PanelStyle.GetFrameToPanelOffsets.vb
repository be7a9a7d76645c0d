' Works out how far the panel sits in from each outer edge of a window or door frame, as an
' OffsetSettings holding bottom, top, left and right amounts. It climbs from the given window to
' its topmost parent and reads most unit answers and product-type flags from that root. It reads
' the door sill, series name, pocket answer and panel dimension from the given window itself.
' Every offset starts from GetFrameThicknessOffsets and adds a clearance picked by product type.
' The bottom also depends on the sill. For ordinary swinging units, the side amounts come from a
' product rule lookup keyed by hinging, sidelite and operation.
Option Strict Off
Option Explicit On

Imports WeltaRia.VSACommon
Imports WeltaRia.VSALogEvent
Imports WeltaRia.VSAPKLibrary

Imports WeltaRia.ProjectConstants

Partial Public Class WindowQuestionFiltering_PanelStyle
    Inherits WeltaRia.VSAPKLibrary
    ''' <summary>
    ''' The amounts of clearance from the outer edge of the frame to the Panel
    ''' </summary>
    Public Function GetFrameToPanelOffsets(ByVal oW As WeltaRia.Window) As OffsetSettings
        ' Panel count from the parent windowset. It stays 0 when there is no windowset or no such
        ' question, so sliding doors then fall to the narrower side clearances below.
        Dim largeTransData As Single
        Dim isFoldingDoor As Boolean
        Dim isMultislide As Boolean
        Dim isOneWide As Boolean
        Dim isPivotDoor As Boolean
        Dim isSlidingDoor As Boolean
        Dim isSwingDoorTransom As Boolean
        Dim isComplementaryProducts As Boolean
        Dim isVistaLuxeAL As Boolean

        ' Base amounts from the frame thickness. Nearly every offset set below is this base plus a
        ' clearance; only the recessed and weep sill cases assign absolute bottom values.
        Dim baseSide As OffsetSettings
        Dim sideOffsetSettings As OffsetSettings
        Dim slFrame As Single
        ' Walks up ParentWindow until none is left, so nested units read the unit answers and type
        ' flags of their outermost frame.
        Dim mainFrameOW As WeltaRia.Window = oW
        While Not (mainFrameOW.ParentWindow Is Nothing)
            mainFrameOW = mainFrameOW.ParentWindow
        End While
        Dim oOp As String
        Dim oHinging As String
        Dim oSideliteOp As String
        Dim oSashMat As String
        Dim oModel As String
        Dim oClad As String
        Dim oPanel As String
        Dim oVintage As String
        Dim oStationaryPanels As String
        Dim oPanelThickness As String
        Dim oSeriesName As String
        ' Read from the window itself rather than the root. An empty result is handled in the same
        ' branch as the aluminum sills.
        Dim oDoorSill As String = CustomString("GetDoorSillFromWindowOrWrap", Nothing, oW)
        oOp = GetQuestionCurrentBackEndValue(mainFrameOW, "Unit", "Operation", True, "")
        oHinging = GetQuestionCurrentBackEndValue(mainFrameOW, "Unit", "Hinging", True, "")
        oSideliteOp = GetQuestionCurrentBackEndValue(mainFrameOW, "Unit", "Sidelite Operation", True, "")
        oSashMat = GetQuestionCurrentBackEndValue(mainFrameOW, "Unit", "Sash Material", True, "")
        oModel = GetQuestionCurrentBackEndValue(mainFrameOW, "Unit", "Model", True, "")
        oClad = GetQuestionCurrentBackEndValue(mainFrameOW, "Unit", "Clad Profile", True, "")
        oPanel = GetQuestionCurrentBackEndValue(mainFrameOW, "Unit", "Panel Style", True, "")
        oVintage = GetQuestionCurrentBackEndValue(mainFrameOW, "Unit", "Vintage", True, "")
        oStationaryPanels = GetQuestionCurrentBackEndValue(mainFrameOW, "Unit", "Stationary Panels", True, "")
        oPanelThickness = GetQuestionCurrentBackEndValue(mainFrameOW, "Unit", "Panel Thickness", True, "")
        oSeriesName = oW.SeriesName.ToString()
        isFoldingDoor = CC_IsFoldingDoorOrWindow(mainFrameOW)
        isMultislide = CC_IsMultiSlide(mainFrameOW)
        isPivotDoor = CC_IsPivotDoor(mainFrameOW)
        isVistaLuxeAL = CC_IsVistaLuxeAL(mainFrameOW)
        isSlidingDoor = CC_IsSlidingDoor(mainFrameOW)
        isSwingDoorTransom = CC_IsSwingingDoorTransom(mainFrameOW)
        isComplementaryProducts = CC_IsComplementaryProducts(mainFrameOW)
        slFrame = GetSRPanelStickingWidth(mainFrameOW)
        isOneWide = CC_IsOneWide(mainFrameOW)
        ' Both checks are needed: without them a missing windowset or question would be
        ' dereferenced.
        If oW.ParentWindowset IsNot Nothing Then
            If oW.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") IsNot Nothing Then
                largeTransData = oW.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
            End If
        End If
        ' Any offset that no branch below assigns keeps whatever a new OffsetSettings holds.
        ' Examples are an aluminum sill whose operation is neither Inswing nor Outswing, or a sill
        ' value with no Case.
        sideOffsetSettings = New OffsetSettings
        baseSide = GetFrameThicknessOffsets(oW)

        ' The forced hinging value flows into the rule lookup key built for swinging units further
        ' down.
        If oSeriesName = "VistaLuxe Collection" And isSwingDoorTransom Then
            oHinging = "TRSM"
        End If
        ' Bottom clearance: the first matching product type wins, in this order: multislide,
        ' sliding, VistaLuxe swing-door transom, pivot (non-AL), then sill-based. A unit flagged
        ' as both multislide and sliding therefore gets the multislide amount.
        If isMultislide Then
            sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 1.1875
        ElseIf isSlidingDoor Then
            If oModel = "Viewport" Then
                sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.28125
            Else
                sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.6796875
            End If
        ElseIf oSeriesName = "VistaLuxe Collection" And isSwingDoorTransom Then
            sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.125
        ElseIf isPivotDoor And Not isVistaLuxeAL Then
            sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.5
        Else
            ' Worked example: an aluminum sill on a non-VistaLuxe inswing door gives base +
            ' 0.46875, whatever the sidelite operation, because that branch is tested first.
            Select Case oDoorSill
                Case "Aluminum", "Aluminum Low Profile", ""
                    If oOp = "Inswing" And Not oSeriesName = "VistaLuxe Collection" Then
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.46875
                    ElseIf oSeriesName = "VistaLuxe Collection" And oOp = "Inswing" And oSideliteOp = "Fixed - Direct Set" Then
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.4375
                    ElseIf oOp = "Inswing" And oSeriesName = "VistaLuxe Collection" Then
                        If isComplementaryProducts Then
                            sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.28125
                        Else
                            sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.21875
                        End If
                    ElseIf oOp = "Outswing" And (Not oSideliteOp = "Fixed - Direct Set" Or oSeriesName = "VistaLuxe Collection") Then
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.4375
                    ElseIf oOp = "Outswing" And oSideliteOp = "Fixed - Direct Set" And oSashMat = "Extruded" Then
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.4375
                    ElseIf oOp = "Outswing" And oSideliteOp = "Fixed - Direct Set" And oPanelThickness = "2 1/4""" Then
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset - 0.234375
                    ElseIf oOp = "Outswing" And oSideliteOp = "Fixed - Direct Set" Then
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset - 0.1875
                    End If
                Case "Bronze"
                    If oSeriesName = "Vivante Windows and Doors" Then
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.1875
                    Else
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 1.1875
                    End If

                ' The first assignment is overwritten for direct-set sidelites, so those end at
                ' base − 0.25 rather than base + 0.40625.
                Case "Adjustable Wood Cap"
                    sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.40625
                    If oSideliteOp = "Fixed - Direct Set" Then
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset - 0.25
                    End If
                ' Only non-VistaLuxe inswing gets 0.625; every other combination falls to 0.53125.
                Case "ADA-compliant w/ Thermal Break"
                    If oOp = "Inswing" And Not oSeriesName = "VistaLuxe Collection" Then
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.625
                    ElseIf oOp = "Inswing" And oSeriesName = "VistaLuxe Collection" Then
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.53125
                    ElseIf oOp = "Outswing" And oSeriesName = "VistaLuxe Collection" Then
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.53125
                    Else
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.53125
                    End If
                Case "ADA-compliant w/o Thermal Break"
                    If Not oSeriesName = "VistaLuxe Collection" Then
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.53125
                    Else
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.53125
                    End If
                Case "Mahogany"
                    sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.4375
                Case "Mahogany - No Edge Glue"
                    sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.625
                Case "Mahogany - Edge Glue"
                    sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.625
                Case "Oak"
                    sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.4375
                Case "Oak - Edge Glue"
                    sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.625
                Case "Custom Species Wood Sill"
                    ' Operations other than Outswing and Inswing leave the bottom offset
                    ' unassigned.
                    If oOp = "Outswing" Then
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.4375
                    ElseIf oOp = "Inswing" Then
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.625
                    End If
                Case "No Sill"
                    If oOp = "Inswing" And Not oSeriesName = "VistaLuxe Collection" Then
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 1.84375
                    ElseIf oOp = "Inswing" And oSeriesName = "VistaLuxe Collection" Then
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.53125
                    ElseIf oOp = "Outswing" And oSeriesName = "VistaLuxe Collection" Then
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 0.53125
                    Else
                        sideOffsetSettings.BottomOffset = baseSide.BottomOffset + 1.40625
                    End If
                ' These sill values replace the base amount instead of adding to it.
                Case "Recessed Non-Weep Sill", "Recessed Weep Sill"
                    sideOffsetSettings.BottomOffset = 0.359375
                Case "Weep Sill"
                    sideOffsetSettings.BottomOffset = 1.8125
            End Select
        End If
        ' Top and side clearances follow their own product-type order. Folding doors appear here
        ' but not in the bottom chain, so their bottom comes from the sill selection unless
        ' another type flag matched first.
        If isMultislide Then
            sideOffsetSettings.TopOffset = baseSide.TopOffset + 1.25

            ' Both sides default to 1.0625. A side that has a pocket gets 3.15625 plus the
            ' individual panel width. For example, a 36 inch panel with the pocket on the left
            ' gives left = base + 39.15625 and right = base + 1.0625.
            Dim pocketWidth1 As Single = 1.0625
            Dim pocketWidth2 As Single = 1.0625
            Dim furtherDimension As Dimension = oW.Dimensions("Individual Panel Width")

            Dim pocketFromSide As String

            If furtherDimension IsNot Nothing Then
                Dim depthAddForExpos As Single = 3.15625
                ' Read from the given window, not the root, unlike the other unit answers.
                pocketFromSide = GetQuestionCurrentBackEndValue(oW, "Unit", "Pocket", True, "")
                Select Case pocketFromSide
                    Case "Pocket on Left - OSV"
                        pocketWidth1 = depthAddForExpos + furtherDimension.Value
                    Case "Pocket on Right - OSV"
                        pocketWidth2 = depthAddForExpos + furtherDimension.Value
                    Case "Pocket on Both Sides"
                        pocketWidth1 = depthAddForExpos + furtherDimension.Value
                        pocketWidth2 = depthAddForExpos + furtherDimension.Value
                End Select
            End If
            sideOffsetSettings.LeftSideOffset = baseSide.LeftSideOffset + pocketWidth1
            sideOffsetSettings.RightSideOffset = baseSide.RightSideOffset + pocketWidth2

        ElseIf isSlidingDoor Then
            If oModel = "Viewport" Then
                sideOffsetSettings.TopOffset = baseSide.TopOffset + 0.28125
            Else
                sideOffsetSettings.TopOffset = baseSide.TopOffset + 0.2890625
            End If
            ' A one-panel sliding door gets the larger clearance on both sides. A three-panel door
            ' gets it on the left only when the hinging starts with "S". Clad sashes get 0.078125
            ' instead of 0.0625. All other panel counts get 0.0625 for clad and 0 otherwise.
            If largeTransData = 1 Or (largeTransData = 3 And oHinging.StartsWith("S")) Then
                If oSashMat = "Clad" Then
                    sideOffsetSettings.LeftSideOffset = baseSide.LeftSideOffset + 0.078125
                Else
                    sideOffsetSettings.LeftSideOffset = baseSide.LeftSideOffset + 0.0625
                End If
            Else
                If oSashMat = "Clad" Then
                    sideOffsetSettings.LeftSideOffset = baseSide.LeftSideOffset + 0.0625
                Else
                    sideOffsetSettings.LeftSideOffset = baseSide.LeftSideOffset + 0.0
                End If
            End If
            ' Mirror of the left side, but it tests whether the hinging ends with "S".
            If largeTransData = 1 Or (largeTransData = 3 And oHinging.EndsWith("S")) Then
                If oSashMat = "Clad" Then
                    sideOffsetSettings.RightSideOffset = baseSide.RightSideOffset + 0.078125
                Else
                    sideOffsetSettings.RightSideOffset = baseSide.RightSideOffset + 0.0625
                End If
            Else
                If oSashMat = "Clad" Then
                    sideOffsetSettings.RightSideOffset = baseSide.RightSideOffset + 0.0625
                Else
                    sideOffsetSettings.RightSideOffset = baseSide.RightSideOffset + 0.0
                End If
            End If
        ElseIf isFoldingDoor Then
            sideOffsetSettings.TopOffset = baseSide.TopOffset + 0.28125
            Dim SIDE_OFFSET_RHS_FFD As Single = 0.0
            ' The same amount goes on both sides. It is 0.125 only when all three conditions hold:
            ' the vintage differs from the listed one, the unit is one wide, and it has stationary
            ' panels. Otherwise it is 0.25.
            If Not oVintage = "Pre-#719" AndAlso isOneWide AndAlso oStationaryPanels = "Yes" Then
                SIDE_OFFSET_RHS_FFD = 0.125
            Else
                SIDE_OFFSET_RHS_FFD = 0.25
            End If
            sideOffsetSettings.LeftSideOffset = baseSide.LeftSideOffset + SIDE_OFFSET_RHS_FFD
            sideOffsetSettings.RightSideOffset = baseSide.RightSideOffset + SIDE_OFFSET_RHS_FFD
        ElseIf isPivotDoor And Not isVistaLuxeAL Then
            ' A pivot door adds 0.25 to the top and both sides; its bottom received 0.5 earlier.
            Dim BOTTOM_OFFSET_PIVOT_DOOR As Single = 0.0
            BOTTOM_OFFSET_PIVOT_DOOR = 0.25
            sideOffsetSettings.TopOffset = baseSide.TopOffset + BOTTOM_OFFSET_PIVOT_DOOR
            sideOffsetSettings.LeftSideOffset = baseSide.LeftSideOffset + BOTTOM_OFFSET_PIVOT_DOOR
            sideOffsetSettings.RightSideOffset = baseSide.RightSideOffset + BOTTOM_OFFSET_PIVOT_DOOR
        Else

            ' Top clearance for swinging units: Vivante gets 0.1875. Other series get 0.125 unless
            ' the sidelite is direct set, in which case the top equals the base.
            If oSeriesName = "Vivante Windows and Doors" Then
                sideOffsetSettings.TopOffset = baseSide.TopOffset + 0.1875
            Else
                If oSideliteOp <> "Fixed - Direct Set" Then
                    sideOffsetSettings.TopOffset = baseSide.TopOffset + 0.125 ' 1/8"
                Else
                    sideOffsetSettings.TopOffset = baseSide.TopOffset
                End If
            End If

            ' Builds the rule lookup key from the hinging, a sidelite suffix, the operation and a
            ' series suffix. For example, a VistaLuxe transom with a direct-set sidelite, swinging
            ' in and not complementary, yields "TRSM-DS-Inswing-VistaLuxe". Sidelite operations
            ' other than the three listed add no suffix.
            Dim opening As String
            opening = oHinging
            Select Case oSideliteOp
                Case "Fixed - Direct Set"
                    opening = opening & "-DS"
                Case "Venting - Hinge Left"
                    opening = opening & "-L"
                Case "Venting - Hinge Right"
                    opening = opening & "-R"
            End Select
            opening = opening & "-" & oOp
            Dim unlockDimensions As Boolean
            Dim productRuleString As String = "141"
            Dim sFlag As String = " "
            ' Holds the parsed lookup amount for both sides in turn; Nothing makes it start at 0.
            Dim leftOffsetValue As Single = Nothing
            If oSeriesName = "VistaLuxe Collection" Then
                If isComplementaryProducts Then
                    opening = opening & "-VistaLuxeComp"
                Else
                    opening = opening & "-VistaLuxe"
                End If
            ElseIf oSeriesName = "Vivante Windows and Doors" Then
                opening = opening & "-Vivante"
            End If

            unlockDimensions = CC_IsUnlockDimensions(oW)
            sFlag = "LH_OFFSET"
            ' Looks up the left amount in rule 141 against the root window. Single.TryParse leaves
            ' 0 when the returned text does not parse, so the side then gets only the base amount.
            Single.TryParse(PK_LookupAttribute(mainFrameOW, productRuleString, opening, sFlag, "-"), leftOffsetValue)
            sideOffsetSettings.LeftSideOffset = baseSide.LeftSideOffset + leftOffsetValue
            sFlag = "RH_OFFSET"
            ' The same variable is reused for the right side. TryParse resets it to 0 on failure,
            ' so a failed right lookup cannot carry over the left value.
            Single.TryParse(PK_LookupAttribute(mainFrameOW, productRuleString, opening, sFlag, "-"), leftOffsetValue)
            sideOffsetSettings.RightSideOffset = baseSide.RightSideOffset + leftOffsetValue
        End If
        ' Returns the new settings object; baseSide is only read.
        Return sideOffsetSettings
    End Function

End Class
