' Turns an edit to a glass, sash, panel, screen, grille or daylight-opening dimension of a window
' sub-unit into a matching change of the outer frame's width or height, before the edit is
' committed. The main routine climbs to the top-level window and takes the difference between the
' new and old values of the edited dimension. It then scales that difference by a count of glass
' columns or rows, a panel count, or a sash-split ratio chosen by product type. The column count
' comes from the helper at the end, which groups glass sub-units by their horizontal start
' position. Some branches instead rewrite the sash split or put the edited dimension back to its
' old value, and a frame change is handed to the top-level window's change tracking only when it
' is positive and differs from the current frame value.
Option Explicit On

Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Data.OleDb

Partial Public Class WindowDimensionLogic
    Inherits NonCS_DimensionLogic
#Region "Before Window Dimension Change Logic Area"
#Region "Before Window Dimension Change Logic: Main Area"
#Region "Before Window Dimension Change Logic: Main Area - Additional Dimensions"
    ''' <summary>
    ''' Does anything only when both dimension objects are present and visible and the top-level
    ''' window has both frame dimensions; otherwise it returns untouched. Each matched case sets
    ''' bFlagRecalculate and adjusts a working copy of the frame width or height. A backend name
    ''' that matches no case leaves the flag False, so nothing is applied or reverted. NewDimension
    ''' is written to in several branches to refuse or undo the edit.
    ''' </summary>
    Private Sub BeforeWindowDimensionChangeLogic_AdditionalDimensions(ByVal NewDimension As Dimension, ByVal OldDimension As Dimension, ByVal oWindow As AWindow)
        ' The edited unit may be nested, so the walk climbs ParentWindow links to the top, and
        ' every frame dimension, product type and glass lookup below is made on that root rather
        ' than on oWindow.
        Dim MyWindow As Window = oWindow
        Do Until MyWindow.ParentWindow Is Nothing
            MyWindow = MyWindow.ParentWindow
        Loop
        ' The guard below treats Nothing from either frame lookup as reason to do nothing.
        Dim cWidthDimension As Dimension = MyWindow.Dimensions("Frame Width")
        Dim cHeightDimension As Dimension = MyWindow.Dimensions("Frame Height")

        If OldDimension Is Nothing OrElse Not OldDimension.Visible OrElse NewDimension Is Nothing OrElse _
            Not NewDimension.Visible OrElse cWidthDimension Is Nothing OrElse cHeightDimension Is Nothing Then
            Return
        End If

        Dim bFlagRecalculate As Boolean = False
        ' The edit is handled as a difference: old 20 and new 22.5 give 2.5, and each case
        ' multiplies that difference by how many such parts span the frame.
        Dim fDimensionDelta As Single = NewDimension.Value - OldDimension.Value
        ' Working copies start at the current frame values, so a case that changes only one axis
        ' leaves the other equal to the frame, and the final comparison then skips it.
        Dim fNewFrameWidth As Single = cWidthDimension.Value
        Dim fNewFrameHeight As Single = cHeightDimension.Value

        Select Case NewDimension.BackendName
            Case "Individual Panel Width"
                ' Folding units and multi-slides leave this edit alone entirely; the multi-slide
                ' test here is made on the edited unit itself, not the root.
                If (CSSharedFunctions.CC_IsFoldingDoorOrWindow(MyWindow) Or CSSharedFunctions.CC_IsMultiSlide(oWindow)) Then Exit Sub
                bFlagRecalculate = True
                Dim fNPW As Single = 0
                ' Both the windowset and its layout question may be absent; then fNPW stays 0.
                If Not MyWindow.ParentWindowset Is Nothing _
                    AndAlso Not MyWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                    fNPW = MyWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                End If
                Dim bIsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(MyWindow)
                ' For a sliding door the delta is multiplied by the panels-wide count, so 1.5
                ' across 3 panels widens the frame by 4.5; with fNPW left at 0 the delta becomes 0
                ' and the frame is unchanged.
                If bIsSlidingDoor = True Then fDimensionDelta *= fNPW
                fNewFrameWidth = fNewFrameWidth + fDimensionDelta

            Case "Individual Panel Height"
                If (CSSharedFunctions.CC_IsFoldingDoorOrWindow(MyWindow) Or CSSharedFunctions.CC_IsMultiSlide(oWindow)) Then Exit Sub
                bFlagRecalculate = True

                fNewFrameHeight = fNewFrameHeight + fDimensionDelta

            ' Same scaling as the panel-width case, but without the folding and multi-slide
            ' exclusion.
            Case "Individual Screen Width"
                bFlagRecalculate = True
                Dim fNPW As Single = 0
                If Not MyWindow.ParentWindowset Is Nothing _
                    AndAlso Not MyWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                    fNPW = MyWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                End If
                Dim bIsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(MyWindow)
                If bIsSlidingDoor = True Then fDimensionDelta *= fNPW
                fNewFrameWidth = fNewFrameWidth + fDimensionDelta

            Case "Individual Screen Height"
                bFlagRecalculate = True

                fNewFrameHeight = fNewFrameHeight + fDimensionDelta

            ' Sash width and the plain panel and screen height cases pass the difference straight
            ' to the frame with no per-column or per-row multiplier.
            Case "Individual Sash Width"
                bFlagRecalculate = True

                fNewFrameWidth = fNewFrameWidth + fDimensionDelta

            Case "Individual Sash Height"
                bFlagRecalculate = True
                Dim bIsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(MyWindow)
                Dim bIsLiftandSlide As Boolean = CSSharedFunctions.CC_IsLiftandSlide(MyWindow)
                Dim bIsMultisLide As Boolean = CSSharedFunctions.CC_IsMultiSlide(MyWindow)
                Dim bIsFoldingDoorOrWIndow As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(MyWindow)
                Dim bIsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(MyWindow)
                Dim bIsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(MyWindow)
                ' A zero count is forced to 1 so the multiplication below cannot wipe out the
                ' delta.
                Dim iNumberOfGlassHigh As Integer = BeforeWindowDimensionChangeLogic_AdditionalDimensions_GetGlassHigh(MyWindow)
                If iNumberOfGlassHigh = 0 Then iNumberOfGlassHigh = 1

                ' Bay-style units split height between a lower and an upper sash by the Custom
                ' Sash Split percentage, so the frame change depends on which sash was edited.
                If MyWindow.ProductType = ProductTypes.Bay Or MyWindow.ProductType = ProductTypes.PXLTHExceptionalAngle Then
                    Dim iEnterBy As Dimension = MyWindow.Dimensions("Enter By")
                    Dim iSash As Dimension = MyWindow.Dimensions("Custom Sash Split")
                    If Not iSash Is Nothing Then
                        ' Only a sub-unit name containing "Lower" counts as the lower sash; any
                        ' other name is handled as the upper one.
                        Dim IsLowerSash As Boolean = (oWindow.SubUnitName.Contains("Lower"))
                        Dim glassheight As Single = 0
                        ' glassheight is the combined height of all glass on the root, the total
                        ' the split percentage is measured against.
                        For Each o As Glass In MyWindow.glass
                            glassheight += o.Height
                        Next
                        ' The gap between the edited unit's first glass height and its
                        ' daylight-opening height is added back, so the new sash value can be
                        ' compared with whole glass heights.
                        Dim AllExceptSashes As Single = oWindow.glass(0).Height - oWindow.glass(0).DOHeight
                        'if sash size was used to set sash total height
                        If Not iEnterBy Is Nothing AndAlso Not iEnterBy.CurrentAnswer Is Nothing Then
                            'if sash result < total sash size then change sash split
                            If NewDimension.Value + AllExceptSashes < glassheight And NewDimension.Value > 0 Then
                                ' With Enter By answered, the frame height stays fixed and the
                                ' split percentage is recomputed instead: glassheight 60, gap 2
                                ' and new value 22 give a lower-sash split of 24 / 60 * 100 = 40.
                                If IsLowerSash Then
                                    iSash.Value = ((NewDimension.Value + AllExceptSashes) / glassheight) * 100
                                Else
                                    ' The upper sash stores the complement, so the same numbers
                                    ' give (60 - 24) / 60 * 100 = 60.
                                    iSash.Value = ((glassheight - (NewDimension.Value + AllExceptSashes)) / glassheight) * 100
                                End If
                            Else 'otherwise, don't allow change
                                ' A value that is not positive, or whose total would reach or pass
                                ' the combined glass height, cannot fit inside the fixed frame, so
                                ' the edit is reverted.
                                NewDimension.Value = OldDimension.Value
                            End If
                        Else
                            If IsLowerSash Then
                                ' Without Enter By the frame grows so that the edited sash keeps
                                ' its share: delta + delta * (100 - s) / s equals delta * 100 / s,
                                ' so split 40 and delta 2 give 2 + 3 = 5.
                                fNewFrameHeight += fDimensionDelta + fDimensionDelta * (100 - iSash.Value) / iSash.Value
                            Else
                                ' The upper sash owns 100 - s percent, so the growth is delta *
                                ' 100 / (100 - s): split 40 and delta 3 give 3 + 2 = 5.
                                fNewFrameHeight += fDimensionDelta + fDimensionDelta * iSash.Value / (100 - iSash.Value)
                            End If
                        End If
                    End If
                Else
                    ' Not binds tighter than And, and And tighter than Or, so this reads as
                    ' (sliding door and not vinyl) or any of the other four types.
                    If (bIsSlidingDoor And Not bIsVinyl Or bIsExteriorDoor Or bIsFoldingDoorOrWIndow Or bIsMultisLide Or bIsLiftandSlide) Then
                        ' The loop examines only the first glass sub-unit: if that is the edited
                        ' one, the frame grows by delta per glass row; otherwise the edit is put
                        ' back. With an empty glass list the body never runs and nothing changes.
                        For Each o As AWindow In CommonConstants.FindSubUnits(MyWindow, "Glass")
                            If oWindow Is o Then
                                fNewFrameHeight = fNewFrameHeight + fDimensionDelta * iNumberOfGlassHigh
                            Else
                                NewDimension.Value = OldDimension.Value
                            End If

                            Exit For
                        Next
                    Else
                        fNewFrameHeight = fNewFrameHeight + fDimensionDelta * iNumberOfGlassHigh
                    End If
                End If

                ' The working height goes through the digit helper once per branch here, after
                ' whichever product-specific rule applied.
                fNewFrameHeight = BeforeWindowDimensionChangeLogic_AdditionalDimensions_RemoveInsignificantDigits(fNewFrameHeight)

            Case "Glass Width"
                bFlagRecalculate = True
                ' Columns of glass rather than the raw glass count, from the helper at the end of
                ' the file.
                Dim iNumberOfGlassWide As Integer = BeforeWindowDimensionChangeLogic_AdditionalDimensions_GetGlassWide(MyWindow)
                If iNumberOfGlassWide = 0 Then iNumberOfGlassWide = 1
                Dim bIsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(MyWindow)
                Dim sUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(MyWindow, "Unit", "Unit Type")
                Dim sHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(MyWindow, "Unit", "Hinging")
                Dim bIsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(MyWindow)
                Dim bIsDoubleHung As Boolean = CSSharedFunctions.CC_IsDoubleHung(MyWindow)
                Dim bIsSingleHung As Boolean = CSSharedFunctions.CC_IsSingleHung(MyWindow)
                Dim bIsDoubleSingleHungStudio As Boolean = CSSharedFunctions.CC_IsDoubleSingleHungStudio(MyWindow)
                Dim bIsMultisLide As Boolean = CSSharedFunctions.CC_IsMultiSlide(MyWindow)
                Dim bIsLiftandSlide As Boolean = CSSharedFunctions.CC_IsLiftandSlide(MyWindow)
                Dim bIsFoldingDoorOrWIndow As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(MyWindow)

                ' Diamond bays and T-bays store Sash Split as a fraction, with the left sash
                ' owning s and the right sash 1 - s.
                If MyWindow.ProductType = ProductTypes.DiamondBay Then
                    Dim iSash As Dimension = MyWindow.Dimensions("Sash Split")
                    If Not iSash Is Nothing Then
                        Dim IsLeftSash As Boolean = (oWindow.SubUnitName.Contains("Left"))
                        If IsLeftSash Then
                            ' delta + delta * (1 - s) / s equals delta / s: split 0.25 and delta 1
                            ' widen the frame by 1 + 3 = 4.
                            fNewFrameWidth += fDimensionDelta + fDimensionDelta * (1 - iSash.Value) / iSash.Value
                        Else
                            ' The right sash grows the frame by delta / (1 - s): split 0.25 and
                            ' delta 3 give 3 + 1 = 4.
                            fNewFrameWidth += fDimensionDelta + fDimensionDelta * iSash.Value / (1 - iSash.Value)
                        End If
                    End If
                ElseIf MyWindow.ProductType = ProductTypes.Tbay Then
                    Dim iSash As Dimension = MyWindow.Dimensions("Sash Split")
                    If Not iSash Is Nothing Then
                        Dim IsLeftSash As Boolean = (oWindow.SubUnitName.Contains("Left"))
                        If IsLeftSash Then
                            fNewFrameWidth += fDimensionDelta + fDimensionDelta * (1 - iSash.Value) / iSash.Value
                        Else
                            fNewFrameWidth += fDimensionDelta + fDimensionDelta * iSash.Value / (1 - iSash.Value)
                        End If
                    End If

                ElseIf MyWindow.ProductType = ProductTypes.PentaBay Then
                    ' A penta bay has two side sashes each owning s and a center owning 1 - 2s.
                    Dim iSash As Dimension = MyWindow.Dimensions("Sash Split")
                    If Not iSash Is Nothing Then
                        Dim IsCenterSash As Boolean = (oWindow.SubUnitName.Contains("Center"))
                        If IsCenterSash Then
                            ' delta + delta * s / (1 - 2s) * 2 equals delta / (1 - 2s): split 0.25
                            ' and delta 1 give 1 + 1 = 2, since the center is half the width.
                            fNewFrameWidth += fDimensionDelta + fDimensionDelta * iSash.Value / (1 - iSash.Value * 2) * 2
                        Else
                            ' For a side sash, delta * 2 + delta * (1 - 2s) / s equals delta / s,
                            ' so split 0.25 and delta 1 give 2 + 2 = 4.
                            fNewFrameWidth += fDimensionDelta * 2 + fDimensionDelta * (1 - iSash.Value * 2) / iSash.Value
                        End If
                    End If
                ElseIf (bIsSlidingDoor And Not bIsVinyl) Then
                    ' With AFA hinging the multiplier is fixed by position: the second glass
                    ' counts twice, and every other glass counts four times, including the only
                    ' glass when fewer than two exist.
                    If sHinging = "AFA" Then
                        Dim bIsSecondGlass As Boolean = False
                        Dim oGlasses As List(Of AWindow) = CommonConstants.FindSubUnits(MyWindow, "Glass")
                        If oGlasses.Count >= 2 Then
                            If oGlasses(1) Is oWindow Then bIsSecondGlass = True
                        End If

                        If bIsSecondGlass Then
                            fNewFrameWidth = fNewFrameWidth + fDimensionDelta * 2
                        Else
                            fNewFrameWidth = fNewFrameWidth + fDimensionDelta * 4
                        End If
                    End If

                    ' Other hinging values fall to the first-glass rule: only an edit on the first
                    ' glass moves the frame, by delta per column, and an edit on any other glass
                    ' is reverted.
                    If sHinging <> "AFA" Then

                        For Each o As AWindow In CommonConstants.FindSubUnits(MyWindow, "Glass")
                            If oWindow Is o Then
                                fNewFrameWidth = fNewFrameWidth + fDimensionDelta * iNumberOfGlassWide
                            Else
                                NewDimension.Value = OldDimension.Value
                            End If

                            Exit For
                        Next
                    End If
                ElseIf bIsMultisLide Or bIsLiftandSlide Then
                    ' Only the first glass is examined; an edit on any other glass exits at once,
                    ' leaving both the typed value and the frame width as they are.
                    For Each o As AWindow In CommonConstants.FindSubUnits(MyWindow, "Glass")
                        If oWindow IsNot o Then
                            Exit For
                        End If

                        Dim sPocket As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(MyWindow, "Unit", "Pocket")
                        Dim dMultiPocketAdd As Integer = 0
                        ' A pocket value containing Left or Right adds one extra width share, and
                        ' Both adds two; the Left/Right test comes first, so a value containing
                        ' both words counts as 1.
                        If sPocket.Contains("Left") Or sPocket.Contains("Right") Then
                            dMultiPocketAdd = 1
                        ElseIf sPocket.Contains("Both") Then
                            dMultiPocketAdd = 2
                        End If

                        ' With 3 columns and a Both pocket the frame grows by delta * 5, so delta
                        ' 1.5 adds 7.5.
                        fNewFrameWidth = fNewFrameWidth + fDimensionDelta * (iNumberOfGlassWide + dMultiPocketAdd)
                        ' The frame change carries the edit, so the glass dimension itself returns
                        ' to its previous value.
                        NewDimension.Value = OldDimension.Value

                        Exit For
                    Next
                ElseIf bIsFoldingDoorOrWIndow Then
                    ' Here only an edit on the first glass changes the frame, and the glass value is
                    ' restored. An edit on any other glass stays as typed, with no frame change.
                    For Each o As AWindow In CommonConstants.FindSubUnits(MyWindow, "Glass")
                        If oWindow IsNot o Then
                            Exit For
                        End If

                        fNewFrameWidth = fNewFrameWidth + fDimensionDelta * iNumberOfGlassWide
                        NewDimension.Value = OldDimension.Value

                        Exit For
                    Next
                Else
                    ' For other product types the frame width grows by delta once per glass
                    ' column.
                    fNewFrameWidth = fNewFrameWidth + fDimensionDelta * iNumberOfGlassWide
                End If

                fNewFrameWidth = BeforeWindowDimensionChangeLogic_AdditionalDimensions_RemoveInsignificantDigits(fNewFrameWidth)

            Case "Glass Height"
                bFlagRecalculate = True
                Dim bIsLiftandSlide As Boolean = CSSharedFunctions.CC_IsLiftandSlide(MyWindow)
                Dim iNumberOfGlassHigh As Integer = BeforeWindowDimensionChangeLogic_AdditionalDimensions_GetGlassHigh(MyWindow)
                If iNumberOfGlassHigh = 0 Then iNumberOfGlassHigh = 1

                ' Same sash-split logic as the sash-height case, except the split is recomputed
                ' only when Enter By holds the glass-size answer, and no daylight-opening gap is
                ' added.
                If MyWindow.ProductType = ProductTypes.Bay Or MyWindow.ProductType = ProductTypes.PXLTHExceptionalAngle Then
                    Dim iEnterBy As Dimension = MyWindow.Dimensions("Enter By")
                    Dim iSash As Dimension = MyWindow.Dimensions("Custom Sash Split")
                    If Not iSash Is Nothing Then
                        Dim IsLowerSash As Boolean = (oWindow.SubUnitName.Contains("Lower"))
                        Dim glassheight As Single = 0
                        For Each o As Glass In MyWindow.glass
                            glassheight += o.Height
                        Next
                        'If sash size was used to set sash total height
                        If Not iEnterBy Is Nothing AndAlso Not iEnterBy.CurrentAnswer Is Nothing _
                            AndAlso iEnterBy.CurrentAnswerBackendName = "Glass Size (Maintain Frame Height)" Then
                            If NewDimension.Value < glassheight And NewDimension.Value > 0 Then
                                If IsLowerSash Then
                                    ' With a combined glass height of 60 and a new lower glass of
                                    ' 24, the split becomes 40; the upper sash again stores the
                                    ' complement.
                                    iSash.Value = (NewDimension.Value / glassheight) * 100
                                Else
                                    iSash.Value = ((glassheight - NewDimension.Value) / glassheight) * 100
                                End If
                            Else 'otherwise, don't allow change
                                NewDimension.Value = OldDimension.Value
                            End If
                        Else
                            If IsLowerSash Then
                                fNewFrameHeight += fDimensionDelta + fDimensionDelta * (100 - iSash.Value) / iSash.Value
                            Else
                                fNewFrameHeight += fDimensionDelta + fDimensionDelta * iSash.Value / (100 - iSash.Value)
                            End If
                        End If
                    End If
                Else
                    ' Among the sliding types only lift-and-slide gets the first-glass rule here;
                    ' every other unit grows by delta per glass row.
                    If bIsLiftandSlide Then
                        For Each o As AWindow In CommonConstants.FindSubUnits(MyWindow, "Glass")
                            If oWindow Is o Then
                                fNewFrameHeight = fNewFrameHeight + fDimensionDelta * iNumberOfGlassHigh
                            Else
                                NewDimension.Value = OldDimension.Value
                            End If

                            Exit For
                        Next
                    Else
                        fNewFrameHeight = fNewFrameHeight + fDimensionDelta * iNumberOfGlassHigh
                    End If
                End If
                fNewFrameHeight = BeforeWindowDimensionChangeLogic_AdditionalDimensions_RemoveInsignificantDigits(fNewFrameHeight)

            Case "Daylight Opening Width"
                bFlagRecalculate = True
                Dim bIsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(MyWindow)
                Dim bIsMultisLide As Boolean = CSSharedFunctions.CC_IsMultiSlide(MyWindow)
                Dim bIsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(MyWindow)
                Dim bIsLiftandSlide As Boolean = CSSharedFunctions.CC_IsLiftandSlide(MyWindow)
                Dim bIsFoldingDoorOrWIndow As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(MyWindow)
                Dim bIsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(MyWindow)
                Dim sHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(MyWindow, "Unit", "Hinging")
                ' The count used here comes from the column helper, even though the variable
                ' carries a height name.
                Dim iNumberOfGlassHigh As Integer = BeforeWindowDimensionChangeLogic_AdditionalDimensions_GetGlassWide(MyWindow)
                If iNumberOfGlassHigh = 0 Then iNumberOfGlassHigh = 1

                If MyWindow.ProductType = ProductTypes.DiamondBay Then
                    Dim iSash As Dimension = MyWindow.Dimensions("Sash Split")
                    If Not iSash Is Nothing Then
                        Dim IsLeftSash As Boolean = (oWindow.SubUnitName.Contains("Left"))
                        If IsLeftSash Then
                            fNewFrameWidth += fDimensionDelta + fDimensionDelta * (1 - iSash.Value) / iSash.Value
                        Else
                            fNewFrameWidth += fDimensionDelta + fDimensionDelta * iSash.Value / (1 - iSash.Value)
                        End If
                    End If
                ElseIf MyWindow.ProductType = ProductTypes.Tbay Then
                    Dim iSash As Dimension = MyWindow.Dimensions("Sash Split")
                    If Not iSash Is Nothing Then
                        Dim IsLeftSash As Boolean = (oWindow.SubUnitName.Contains("Left"))
                        If IsLeftSash Then
                            fNewFrameWidth += fDimensionDelta + fDimensionDelta * (1 - iSash.Value) / iSash.Value
                        Else
                            fNewFrameWidth += fDimensionDelta + fDimensionDelta * iSash.Value / (1 - iSash.Value)
                        End If
                    End If

                ElseIf MyWindow.ProductType = ProductTypes.PentaBay Then
                    Dim iSash As Dimension = MyWindow.Dimensions("Sash Split")
                    If Not iSash Is Nothing Then
                        Dim IsCenterSash As Boolean = (oWindow.SubUnitName.Contains("Center"))
                        If IsCenterSash Then
                            fNewFrameWidth += fDimensionDelta + fDimensionDelta * iSash.Value / (1 - iSash.Value * 2) * 2
                        Else
                            fNewFrameWidth += fDimensionDelta * 2 + fDimensionDelta * (1 - iSash.Value * 2) / iSash.Value
                        End If
                    End If


                ElseIf (bIsMultisLide Or bIsLiftandSlide) Then
                    ' Same pocket-aware first-glass rule as for glass width: other glasses are
                    ' ignored, and an edit on the first one widens the frame and is then reverted.
                    For Each o As AWindow In CommonConstants.FindSubUnits(MyWindow, "Glass")
                        If oWindow IsNot o Then
                            Exit For
                        End If

                        Dim sPocket As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(MyWindow, "Unit", "Pocket")
                        Dim dMultiPocketAdd As Integer = 0
                        If sPocket.Contains("Left") Or sPocket.Contains("Right") Then
                            dMultiPocketAdd = 1
                        ElseIf sPocket.Contains("Both") Then
                            dMultiPocketAdd = 2
                        End If

                        fNewFrameWidth = fNewFrameWidth + fDimensionDelta * (iNumberOfGlassHigh + dMultiPocketAdd)
                        NewDimension.Value = OldDimension.Value

                        Exit For
                    Next
                ElseIf (bIsFoldingDoorOrWIndow Or bIsExteriorDoor) Then
                    ' Folding units and exterior doors revert an edit on any glass except the
                    ' first, unlike the multi-slide branch above, which leaves it as typed.
                    For Each o As AWindow In CommonConstants.FindSubUnits(MyWindow, "Glass")
                        If oWindow Is o Then
                            fNewFrameWidth = fNewFrameWidth + fDimensionDelta * iNumberOfGlassHigh
                        Else
                            NewDimension.Value = OldDimension.Value
                        End If

                        Exit For
                    Next
                ElseIf bIsSlidingDoor And Not bIsVinyl Then

                    ' The AFA multipliers, 2 for the second glass and 4 otherwise, match the
                    ' glass-width case.
                    If sHinging = "AFA" Then
                        Dim bIsSecondGlass As Boolean = False
                        Dim oGlasses As List(Of AWindow) = CommonConstants.FindSubUnits(MyWindow, "Glass")
                        If oGlasses.Count >= 2 Then
                            If oGlasses(1) Is oWindow Then bIsSecondGlass = True
                        End If

                        If bIsSecondGlass Then
                            fNewFrameWidth = fNewFrameWidth + fDimensionDelta * 2
                        Else
                            fNewFrameWidth = fNewFrameWidth + fDimensionDelta * 4
                        End If
                    End If

                    If sHinging <> "AFA" Then
                        For Each o As AWindow In CommonConstants.FindSubUnits(MyWindow, "Glass")
                            If oWindow Is o Then
                                fNewFrameWidth = fNewFrameWidth + fDimensionDelta * iNumberOfGlassHigh
                            Else
                                NewDimension.Value = OldDimension.Value
                            End If

                            Exit For
                        Next
                    End If
                Else
                    fNewFrameWidth = fNewFrameWidth + fDimensionDelta * iNumberOfGlassHigh
                End If


                fNewFrameWidth = BeforeWindowDimensionChangeLogic_AdditionalDimensions_RemoveInsignificantDigits(fNewFrameWidth)

            Case "Daylight Opening Height"
                bFlagRecalculate = True
                Dim bIsVinyl As Boolean = CSSharedFunctions.CC_IsVinyl(MyWindow)
                Dim bIsLiftandSlide As Boolean = CSSharedFunctions.CC_IsLiftandSlide(MyWindow)
                Dim bIsMultisLide As Boolean = CSSharedFunctions.CC_IsMultiSlide(MyWindow)
                Dim bIsFoldingDoorOrWIndow As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(MyWindow)
                Dim bIsSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(MyWindow)
                Dim bIsExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(MyWindow)
                Dim iNumberOfGlassHigh As Integer = BeforeWindowDimensionChangeLogic_AdditionalDimensions_GetGlassHigh(MyWindow)
                If iNumberOfGlassHigh = 0 Then iNumberOfGlassHigh = 1

                ' Here the split is recomputed only when Enter By holds the daylight-opening
                ' answer, and the gap is added so the comparison is made against glass height.
                If MyWindow.ProductType = ProductTypes.Bay Or MyWindow.ProductType = ProductTypes.PXLTHExceptionalAngle Then
                    Dim iEnterBy As Dimension = MyWindow.Dimensions("Enter By")
                    Dim iSash As Dimension = MyWindow.Dimensions("Custom Sash Split")
                    If Not iSash Is Nothing Then
                        Dim IsLowerSash As Boolean = (oWindow.SubUnitName.Contains("Lower"))
                        Dim glassheight As Single = 0
                        For Each o As Glass In MyWindow.glass
                            glassheight += o.Height
                        Next
                        Dim AllExceptSashes As Single = oWindow.glass(0).Height - oWindow.glass(0).DOHeight
                        'if sash size was used to set sash total height
                        If Not iEnterBy Is Nothing AndAlso Not iEnterBy.CurrentAnswer Is Nothing _
                            AndAlso iEnterBy.CurrentAnswerBackendName = "Daylight Opening Size (Maintain Frame Height)" Then
                            'if sash result < total sash size then change sash split
                            If NewDimension.Value + AllExceptSashes < glassheight And NewDimension.Value > 0 Then
                                If IsLowerSash Then
                                    iSash.Value = ((NewDimension.Value + AllExceptSashes) / glassheight) * 100
                                Else
                                    iSash.Value = ((glassheight - (NewDimension.Value + AllExceptSashes)) / glassheight) * 100
                                End If
                            Else 'otherwise, don't allow change
                                NewDimension.Value = OldDimension.Value
                            End If
                        Else
                            If IsLowerSash Then
                                fNewFrameHeight += fDimensionDelta + fDimensionDelta * (100 - iSash.Value) / iSash.Value
                            Else
                                fNewFrameHeight += fDimensionDelta + fDimensionDelta * iSash.Value / (100 - iSash.Value)
                            End If
                        End If
                    End If
                Else
                    ' Fully parenthesised, but it groups the same way as the sash-height test.
                    If (bIsSlidingDoor And Not bIsVinyl) Or bIsExteriorDoor Or bIsFoldingDoorOrWIndow Or bIsMultisLide Or bIsLiftandSlide Then
                        For Each o As AWindow In CommonConstants.FindSubUnits(MyWindow, "Glass")
                            If oWindow Is o Then
                                fNewFrameHeight += fDimensionDelta * iNumberOfGlassHigh
                            Else
                                NewDimension.Value = OldDimension.Value
                            End If

                            Exit For
                        Next
                    Else
                        fNewFrameHeight += fDimensionDelta * iNumberOfGlassHigh
                    End If
                End If
                fNewFrameHeight = BeforeWindowDimensionChangeLogic_AdditionalDimensions_RemoveInsignificantDigits(fNewFrameHeight)

            Case "Grille Width"
                bFlagRecalculate = True
                ' Grille columns are counted with the same glass-column helper.
                Dim iNumberOfGrilleWide As Integer = BeforeWindowDimensionChangeLogic_AdditionalDimensions_GetGlassWide(MyWindow)
                If iNumberOfGrilleWide = 0 Then iNumberOfGrilleWide = 1

                ' The difference counts once per column: delta 0.25 over 4 columns widens the
                ' frame by 1.
                fDimensionDelta *= iNumberOfGrilleWide
                fNewFrameWidth = BeforeWindowDimensionChangeLogic_AdditionalDimensions_RemoveInsignificantDigits(fNewFrameWidth + fDimensionDelta)

            Case "Grille Height"
                bFlagRecalculate = True
                Dim iNumberOfGrilleHigh As Integer = BeforeWindowDimensionChangeLogic_AdditionalDimensions_GetGlassHigh(MyWindow)
                If iNumberOfGrilleHigh = 0 Then iNumberOfGrilleHigh = 1

                ' The height difference counts once per glass row, so delta 0.5 over 3 rows raises
                ' the frame by 1.5; unlike the other branches, the result is not passed through
                ' the digit helper.
                fNewFrameHeight = fNewFrameHeight + fDimensionDelta * iNumberOfGrilleHigh
        End Select

        ' The axis is chosen by the edited dimension's name, not by which working value changed: a
        ' name containing "Width" updates only the frame width. A width edit whose new value or
        ' new frame width is zero or below cannot reach the height branch, because its name lacks
        ' "Height", so it ends up reverted.
        If bFlagRecalculate Then
            If NewDimension.BackendName.Contains("Width") AndAlso NewDimension.Value > 0 AndAlso fNewFrameWidth > 0 Then
                ' Equal values are skipped, so an edit that nets no frame change, such as an
                ' ignored later-glass edit or a zeroed sliding-door delta, records nothing.
                If Not CommonConstants.SinglesAreEqual(cWidthDimension.Value, fNewFrameWidth) Then
                    ' The change is routed through the root window's tracking rather than written
                    ' into the frame dimension directly.
                    MyWindow.TrackDimensionChange(cWidthDimension, fNewFrameWidth)
                End If
            ElseIf NewDimension.BackendName.Contains("Height") AndAlso NewDimension.Value > 0 AndAlso fNewFrameHeight > 0 Then
                If Not CommonConstants.SinglesAreEqual(cHeightDimension.Value, fNewFrameHeight) Then
                    MyWindow.TrackDimensionChange(cHeightDimension, fNewFrameHeight)
                End If
            Else
                ' A non-positive result is refused by restoring the old value, for example a glass
                ' width typed as 0, or a shrink that would take the frame to zero.
                NewDimension.Value = OldDimension.Value
            End If
        End If
    End Sub
    ''' <summary>
    ''' Counts glass columns of a unit: glass sub-units that share a StartX are treated as one
    ''' column, so four panes at StartX 0, 0, 30 and 30 give 2. Double-hung and single-hung units,
    ''' including their bay forms, report 1 whenever they have more than one column, as do exterior
    ''' doors with the "2 Lites Over 2 Panels" style. A unit with no glass gives 0, which the
    ''' callers raise to 1.
    ''' </summary>
    Private Function BeforeWindowDimensionChangeLogic_AdditionalDimensions_GetGlassWide(ByVal oParentWindow) As Integer
        ' Read once up front and used only for the exterior-door check below.
        Dim sPanelStyles As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Panel Style", True)
        Dim oGlassesNoDuplicates As New WindowList
        For Each oGlass As AWindow In CommonConstants.FindSubUnits(oParentWindow, "Glass")
            Dim bAlreadyHaveThisGlass As Boolean = False
            For Each oGlass2 As AWindow In oGlassesNoDuplicates
                ' Positions are compared with the shared single-precision equality helper rather
                ' than =, and the first glass found at each position is the one kept.
                If CommonConstants.SinglesAreEqual(oGlass2.StartX, oGlass.StartX) Then
                    bAlreadyHaveThisGlass = True
                    Exit For
                End If
            Next

            If Not bAlreadyHaveThisGlass Then
                oGlassesNoDuplicates.Add(oGlass)
            End If
        Next
        If CSSharedFunctions.CC_IsDoubleHung(oParentWindow) Or _
                CSSharedFunctions.CC_IsSingleHung(oParentWindow) Or _
                CSSharedFunctions.CC_IsDoubleHungBay(oParentWindow) Or _
                CSSharedFunctions.CC_IsSingleHungBay(oParentWindow) Then
            ' For these types a frame edit is weighed as a single column once more than one is
            ' found; a single column already returns 1 below.
            If oGlassesNoDuplicates.Count > 1 Then Return 1
        End If
        If CSSharedFunctions.CC_IsExteriorDoor(oParentWindow) And _
            sPanelStyles = "2 Lites Over 2 Panels" Then
            If oGlassesNoDuplicates.Count > 1 Then Return 1
        End If
        Return oGlassesNoDuplicates.Count
    End Function
#End Region 'Before Window Dimension Change Logic: Main Area - Additional Dimensions
#End Region 'Before Window Dimension Change Logic: Main Area
#End Region 'Before Window Dimension Change Logic Area
End Class
