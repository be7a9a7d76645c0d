Option Explicit On
Option Strict On

Partial Public Class WindowDimensionLogic
    Inherits NonCS_DimensionLogic

    ''' <summary>
    ''' Windowset-level handler. Reads width and height from the radius DLO bounding box and the
    ''' Overall DLO Short Side and Radius questions, adjusts the radius for the changed question,
    ''' then writes both questions back. The radius uses the full width as half-chord: R = (D^2 +
    ''' W^2) / (2D).
    ''' </summary>
    Private Sub QuarterEyebrowRadiusDLODimensionChangeLogic(ByVal NewDimension As Dimension, ByVal oldDimension As Dimension, ByVal sourceWindowset As ParadigmPlus.AWindowset)
        'This method is the workhorse that is called when a DLO radius dimension on a quarter or eyebrow windowset changes.
        'If the underlying DLO shape needs to be changed due to a radius change, it is handled here.
        Const Padding As Double = 1.25E-05
        Dim Valid As Boolean = False
        Dim DLOShortSideDimensionWithSF As Single = 0.0F
        Dim DLOWidth As Single = Single.MinValue
        Dim DLOHeight As Single = 0.0F
        Dim CurrentRadiusDimension As Single = 0.0F
        Dim smallestRadius As Single = 0.0F
        Dim currentOpeningSize As Single = 0.0F
        Dim tempDimension As Dimension = Nothing
        Dim rlprops As CSSharedFunctions.RadiusDLOBoundingBoxProperties = Nothing

        'For quarter and eyebrow radius DLOs, the width will be the same as the radius. Therefore,
        'there is a tolerance check for both the width and the radius.
        Dim ntc As CSSharedFunctions.ToleranceNumberComparison = New CSSharedFunctions.ToleranceNumberComparison(Padding)

        ' If rlprops is still Nothing after this call, nothing below runs and no dimension is
        ' changed.
        CSSharedFunctions.GetBoundingBoxForRadiusDLO(sourceWindowset, rlprops)

        If (Not rlprops Is Nothing) Then
            'Set the DLO width and height.
            DLOWidth = rlprops.SharedDLOWidth
            DLOHeight = rlprops.OverallHeight

            tempDimension = sourceWindowset.Dimensions("Overall DLO Short Side")
            If (Not tempDimension Is Nothing) Then
                DLOShortSideDimensionWithSF = tempDimension.Value
            End If

            tempDimension = sourceWindowset.Dimensions("Overall DLO Radius")

            If (Not tempDimension Is Nothing) Then
                CurrentRadiusDimension = tempDimension.Value
            End If

            'Get the opening size--current value will be stale.
            If (Not DLOWidth <= 0) AndAlso (Not DLOShortSideDimensionWithSF < 0) Then
                ' Opening (drop) = height - short side. Example: height 40, short side 30 gives
                ' 10. With a non-positive width or a negative short side the opening stays 0, and
                ' the error check then reverts a short-side or radius change.
                currentOpeningSize = DLOHeight - DLOShortSideDimensionWithSF
            End If

            Dim W As Single = DLOWidth
            Dim H As Single = currentOpeningSize

            ' smallestRadius stays 0 unless both width and opening are positive. Every later test
            ' pairs it with "smallestRadius > 0", so a 0 turns the minimum-radius checks off
            ' rather than failing them.
            If (W > 0) AndAlso (H > 0) Then
                'Verify that H is less than D to make sure that the radius is picked for the width.
                If (DLOWidth < currentOpeningSize) Then
                    ' Swapping puts the shorter side in the divisor. Example: width 10, opening 30
                    ' swapped gives (100 + 900) / 20 = 50, while dividing by the longer side would
                    ' give (900 + 100) / 60 = 16.67.
                    W = currentOpeningSize
                    H = DLOWidth
                End If

                ' Smallest radius that still spans both sides, from the sagitta formula with H as
                ' the shorter side. Example: width 30, opening 10 gives (100 + 900) / 20 = 50.
                ' Because H is the shorter side, the result is never less than the longer side (30
                ' here).
                smallestRadius = CSng((H ^ 2 + 0.0 + W ^ 2) / (2 * H))
            End If

            ' Only the short-side and radius cases set Valid. The frame width, radius type and
            ' facing cases skip the error check below and go straight to the write-back whenever
            ' the opening and radius are positive.
            Select Case NewDimension.BackendName
                ' Inside the LE guard the radius formula below is the same sum as smallestRadius
                ' (opening as H, width as W), so a radius that is too small is raised to exactly
                ' the minimum and a large enough radius is kept.
                Case "Overall DLO Short Side"
                    'the new dimension is the overall short side. This is the likely case when a sash is being grown.

                    Valid = True

                    'if a radius value has already been created due to a big window being grown,
                    'the check that needs to be done if the dimension is not smaller than the current radius.
                    If (CSSharedFunctions.NumberComparisons.LE(currentOpeningSize, DLOWidth, ntc) AndAlso _
                        (currentOpeningSize > 0) AndAlso _
                        (CSSharedFunctions.NumberComparisons.LT(CurrentRadiusDimension, smallestRadius, ntc)) AndAlso _
                        (smallestRadius > 0)) Then

                        'Make sure that the radius is big enough. Otherwise, calcuate the new radius.
                        'NOTE: when user-based radius changes are setup, this radius change may be skipped.
                        CurrentRadiusDimension = CSng((currentOpeningSize ^ 2 + DLOWidth ^ 2) / (2 * currentOpeningSize))
                    End If

                Case "Overall DLO Radius"
                    'The radius is changing. This is typically due to the user changing the radius.

                    Valid = True
                    ' The typed radius is taken as is; the error check below reverts it when it is
                    ' under the width or under smallestRadius.
                    CurrentRadiusDimension = NewDimension.Value

                ' Same adjustment as for the short side, but Valid stays False, so the new values
                ' are written without the error check.
                Case "Overall Frame Width"
                    'the new dimension is the overall frame width. This is the likely case when a sash is being grown.

                    If (CSSharedFunctions.NumberComparisons.LE(currentOpeningSize, DLOWidth, ntc) AndAlso _
                    (currentOpeningSize > 0) AndAlso _
                    (CSSharedFunctions.NumberComparisons.LT(CurrentRadiusDimension, smallestRadius, ntc)) AndAlso _
                    (smallestRadius > 0)) Then

                        'Make sure that the radius is big enough. Otherwise, calcuate the new radius.
                        CurrentRadiusDimension = CSng((currentOpeningSize ^ 2 + DLOWidth ^ 2) / (2 * currentOpeningSize))
                    End If
                Case "Overall Radius Type"

                    If (Not NewDimension.CurrentAnswer Is Nothing) Then

                        Select Case NewDimension.CurrentAnswer.BackendName
                            Case "Individual Radius"
                                'This logic makes sure that when the radius type dimension is changed, the associated dimensions are
                                'made realistic.
                                'If the radius is big enough, the associated dlo short side and dlo radius dimension is unchanged.
                                currentOpeningSize = DLOHeight - DLOShortSideDimensionWithSF

                                ' When the opening is taller than the shared width, the opening is
                                ' derived from the current radius instead, and the short side is
                                ' recalculated from it.
                                If (currentOpeningSize > rlprops.SharedDLOWidth) Then
                                    currentOpeningSize = 0
                                    If (CurrentRadiusDimension > 0) Then
                                        ' Sagitta of an arc with radius R over a half-chord equal
                                        ' to the width: R - Sqrt(R^2 - W^2). Example: R = 50, W =
                                        ' 30 gives 50 - 40 = 10. When the width is above the
                                        ' radius, Math.Sqrt gets a negative argument and returns
                                        ' NaN, which fails every "> 0" test below, so nothing is
                                        ' written back.
                                        currentOpeningSize = CSng(CurrentRadiusDimension - Math.Sqrt(CurrentRadiusDimension ^ 2 - DLOWidth ^ 2))
                                        If CSSharedFunctions.NumberComparisons.GE(DLOWidth, CurrentRadiusDimension, ntc) Then
                                            ' With the width not below the radius (within
                                            ' tolerance), no arc of this radius spans the width,
                                            ' so the radius type is set back to its old value. The
                                            ' method still goes on to the write-back step.
                                            NewDimension.Value = oldDimension.Value
                                        ElseIf (DLOWidth > 0) AndAlso (CSSharedFunctions.NumberComparisons.GT(DLOHeight, currentOpeningSize, ntc)) Then

                                            '^This is a DLO that has a radius between 12.5 and 22.5 degrees. Use the side of the window.
                                            'This is a narrow window--setting an overall radius will make the window big. Set the dimension to the current values.
                                            DLOShortSideDimensionWithSF = DLOHeight - currentOpeningSize
                                        End If
                                    End If
                                ElseIf (CSSharedFunctions.NumberComparisons.LT(CurrentRadiusDimension, smallestRadius, ntc) AndAlso (smallestRadius > 0)) Then
                                    'Radius is too small, but we don't want to change the shortsidedimension value. Set the radius to the largest value possible.
                                    CurrentRadiusDimension = CSng((currentOpeningSize ^ 2 + rlprops.SharedDLOWidth ^ 2) / (2 * currentOpeningSize))
                                End If

                            Case "Shared Radius"
                                ' Same value as the opening computed earlier whenever
                                ' smallestRadius > 0, so the division below is never by zero.
                                currentOpeningSize = DLOHeight - DLOShortSideDimensionWithSF

                                'This logic makes sure that when the radius type dimension is changed, the associated dimensions are
                                'made realistic.
                                If (CSSharedFunctions.NumberComparisons.LT(CurrentRadiusDimension, smallestRadius, ntc) AndAlso (smallestRadius > 0)) Then
                                    'Radius is too small, but we don't want to change the shortsidedimension value. Set the radius to the largest value possible.
                                    CurrentRadiusDimension = CSng((currentOpeningSize ^ 2 + rlprops.SharedDLOWidth ^ 2) / (2 * currentOpeningSize))
                                End If
                        End Select
                    End If

                Case "Overall DLO Radius Facing"
                    'This logic makes sure that when the radius type dimension is changed, the associated dimensions are
                    'made realistic.
                    If (CSSharedFunctions.NumberComparisons.LT(CurrentRadiusDimension, smallestRadius, ntc) AndAlso (smallestRadius > 0)) Then
                        'Radius is too small, but we don't want to change the shortsidedimension value. Set the radius to the largest value possible.
                        currentOpeningSize = DLOHeight - DLOShortSideDimensionWithSF
                        ' Guarded by smallestRadius > 0, which only happens when the opening was
                        ' positive, so 2 * currentOpeningSize is non-zero.
                        CurrentRadiusDimension = CSng((currentOpeningSize ^ 2 + rlprops.SharedDLOWidth ^ 2) / (2 * currentOpeningSize))
                    End If
            End Select

            'Only check for errors if the dimension change constitutes a shape change.
            If (Valid) Then
                'Do general error checking since an error has been encountered in autosizing.
                'if the short side is less than or equal to 0, the DLO becomes small
                'If short side is greather than the DLO Height, something is wrong
                'If there is no sum of square radius found, something is wrong
                'If the radius is greater than the largest min width and less than the longest side of the DLO, that is wrong.
                If ((currentOpeningSize <= 0) _
                            OrElse _
                            ((currentOpeningSize > 0) AndAlso (DLOWidth = Single.MaxValue)) _
                            OrElse _
                            (CSSharedFunctions.NumberComparisons.LT(CurrentRadiusDimension, DLOWidth, ntc)) _
                            OrElse _
                            ((smallestRadius > 0) AndAlso (CSSharedFunctions.NumberComparisons.LT(CurrentRadiusDimension, smallestRadius, ntc))) _
                            OrElse _
                            (CSSharedFunctions.NumberComparisons.GT(currentOpeningSize, DLOHeight, ntc))) Then

                    'Change the radius to be equal to the old one--we do not want to create an error in this radius change.
                    NewDimension.Value = oldDimension.Value
                    ' Only NewDimension is reverted; Overall DLO Radius and Overall DLO Short Side
                    ' keep their current values.
                    Exit Sub
                End If
            End If

            'An error is not encountered. Not it is time to calculate the best radius value.
            ' Notice the following: RT = R(2)L(0)/2L-L(0)
            ' In the E and EF windows, the H = RT
            ' In the EG windows, L=R and H=RT and B is the width of the sillhouette.
            ' R = (L^2+L(0)^2)/(2L)

            'Only change the radius if a new DLO shape can be created.
            If (currentOpeningSize > 0) AndAlso (CurrentRadiusDimension > 0) Then
                'Set the DLO radius to the new radius value.
                tempDimension = sourceWindowset.Dimensions("Overall DLO Radius")
                If (Not tempDimension Is Nothing) Then tempDimension.Value = CurrentRadiusDimension

                'Set the DLO short side.
                tempDimension = sourceWindowset.Dimensions("Overall DLO Short Side")
                If (Not tempDimension Is Nothing) Then
                    ' A short side of 0 or less (question missing or none entered) is replaced by
                    ' height minus opening, so the drawn arc matches the radius just written.
                    If (DLOShortSideDimensionWithSF > 0) Then
                        'Set the DLO short side with the initial short side passed in.
                        tempDimension.Value = DLOShortSideDimensionWithSF
                    Else
                        'Set to a value that will work to draw the correct radius.
                        tempDimension.Value = DLOHeight - currentOpeningSize
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub ValidateDLORadiusDimensions(ByVal newDimension As Dimension, ByVal OldDimension As Dimension, _
                                            ByVal SourceWindow As ParadigmPlus.AWindow)
        ' Validates the radius values for eyebrow and quarter-eyebrow radius DLO windows.

        If (Not SourceWindow Is Nothing) AndAlso (CSSharedFunctions.WindowIsRadiusDLO(SourceWindow)) _
        AndAlso (Not newDimension Is Nothing) AndAlso (Not OldDimension Is Nothing) Then
            'Verify that we have an appropriate radius and adjust the UI (and the eyebrow width).
            Dim radiiChanged As DimensionList = Nothing
            ' The list persists between calls in the window's property bag under this key. It is
            ' stored back only in the frame width and height branch, so a fresh list created below
            ' is kept only there.
            radiiChanged = CType(SharedLibrary.GetPropertyBagItem(SourceWindow, "RadiusDLODimensionChangedList"), DimensionList)

            If (radiiChanged Is Nothing) Then
                radiiChanged = New DimensionList
            End If

            If (Not radiiChanged Is Nothing) Then
                Dim win As AWindow
                Select Case newDimension.BackendName
                    ' Frame size changes are only recorded; no radius or short side is
                    ' recalculated for them.
                    Case "Frame Width", "Frame Height"
                        'Add the dimension to the list.
                        radiiChanged.Add(newDimension)
                        SharedLibrary.SetPropertyBagItem(SourceWindow, "RadiusDLODimensionChangedList", radiiChanged)
                        Exit Sub
                    Case "Drop", "Custom Drop"

                        ' A window with subunits passes a drop change to each subunit and returns
                        ' without running the shape logic on itself.
                        Select Case SourceWindow.SubUnitType
                            Case ParadigmPlus.SubUnitTypes.None

                            Case Else
                                For Each win In SourceWindow.SubUnits
                                    ValidateDLORadiusDimensions(newDimension, OldDimension, win)
                                Next
                                Exit Sub
                        End Select

                    Case Else

                End Select
            End If

            ' Dispatch depends on the parent windowset's DLO shape; any other shape changes
            ' nothing. The AWindow overload of the quarter eyebrow handler is the one called here.
            Select Case CSSharedFunctions.WindowsetDLOShape(SourceWindow.ParentWindowset)
                Case WindowTypes.EyebrowRadiusDLO
                    EyebrowRadiusDLODimensionChangeLogic(newDimension, OldDimension, SourceWindow)
                    Exit Sub
                Case WindowTypes.QtrEyebrowRadiusDLO
                    QuarterEyebrowRadiusDLODimensionChangeLogic(newDimension, OldDimension, SourceWindow)
                    Exit Sub
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Window-level eyebrow handler. DLOWidth is the full chord, so half of it is used: R = (D^2 +
    ''' (W/2)^2) / (2D). Example: width 60, drop 10 gives (100 + 900) / 20 = 50.
    ''' </summary>
    Private Sub EyebrowRadiusDLODimensionChangeLogic(ByVal newDimension As Dimension, ByVal oldDimension As Dimension, _
                                                     ByVal sourcewindow As AWindow)
        'This method is the workhorse that is called when a DLO radius dimension on a quarter or eyebrow window changes.
        'If the underlying DLO shape needs to be changed due to a radius change, it is handled here.

        If (Not sourcewindow Is Nothing) AndAlso (Not newDimension Is Nothing) _
            AndAlso (Not oldDimension Is Nothing) Then
            Const Padding As Double = 1.25E-05
            Dim Valid As Boolean = False
            Dim DLOShortSideDimension As Single = 0.0F
            Dim DLORadiusDimension As Single = 0.0F
            Dim DropDimension As Single = 0.0F
            Dim DLOWidth As Single = Single.MinValue
            Dim DLOHeight As Single = 0.0F
            Dim smallestRadius As Single = 0.0F
            Dim tempDimension As Dimension = Nothing
            Dim mainwindow As AWindow = Nothing
            Dim rlprops As CSSharedFunctions.RadiusDLOBoundingBoxProperties = Nothing

            Dim ntc As CSSharedFunctions.ToleranceNumberComparison = New CSSharedFunctions.ToleranceNumberComparison(Padding)

            'Find the main window.
            mainwindow = SharedLibrary.GetMainWindow(sourcewindow)

            CSSharedFunctions.GetBoundingBoxForRadiusDLO(sourcewindow, rlprops)

            If (Not rlprops Is Nothing) Then
                DLOWidth = rlprops.SharedDLOWidth
                DLOHeight = rlprops.OverallHeight
                tempDimension = sourcewindow.Dimensions("DLO Short Side")
                If (Not tempDimension Is Nothing) Then DLOShortSideDimension = tempDimension.Value
                tempDimension = sourcewindow.Dimensions("DLO Radius")
                If (Not tempDimension Is Nothing) Then DLORadiusDimension = tempDimension.Value

                If (Not DLOWidth <= 0) AndAlso (Not DLOShortSideDimension <= 0) Then
                    DropDimension = DLOHeight - DLOShortSideDimension
                End If

                Dim W As Single = DLOWidth
                Dim H As Single = DropDimension

                If (W > 0) AndAlso (H > 0) Then
                    'Verify that H is less than D to make sure that the radius is pick for the width.
                    If (DLOWidth < DropDimension) Then
                        W = DropDimension
                        H = DLOWidth
                    End If

                    smallestRadius = CSng((H ^ 2 + 0.0 + W ^ 2) / (2 * H))
                End If

                Select Case newDimension.BackendName
                    Case "Drop", "Custom Drop" 'or scenarios with subunits.
                        'The dimension changed is the drop. We then want to find the appropriate short side and radius.

                        Valid = True

                        ' A zero drop divides by zero in the radius formula below; Double
                        ' arithmetic gives infinity or NaN rather than an exception, and the drop
                        ' <= 0 check rejects it before anything is written.
                        DropDimension = newDimension.Value
                        ' A negative drop falls back to a positive Custom Drop on this window,
                        ' then on the main window. If neither exists the drop stays negative and
                        ' the error check reverts the change.
                        If (DropDimension < 0) Then
                            'This is a large window that is repeated for map making purposes only. we should default to the custom drop value if it is available
                            tempDimension = sourcewindow.Dimensions("Custom Drop")
                            If (tempDimension Is Nothing) AndAlso (Not mainwindow Is Nothing) Then
                                tempDimension = mainwindow.Dimensions("Custom Drop")
                            End If
                            If (Not tempDimension Is Nothing) AndAlso (tempDimension.Value > 0) Then DropDimension = tempDimension.Value
                        End If

                        'Calculate the radius when the dimension is the drop.
                        DLORadiusDimension = CSng((DropDimension ^ 2 + (DLOWidth / 2) ^ 2) / (2 * DropDimension))

                        'Calculate the short side when the dimension is the drop.
                        DLOShortSideDimension = DLOHeight - DropDimension
                    Case "DLO Radius Facing"
                        'Radius type is shared or individual

                        'The logic below only needs to be run if the radius direction is set to down. This is because Up is always assumed to be an "OK" value.
                        If (CSSharedFunctions.NumberComparisons.LT(DLORadiusDimension, smallestRadius, ntc) AndAlso (smallestRadius > 0)) Then
                            'The radius is currently less than the smallest radius. We need to update the short side and radius.
                            DropDimension = DLOHeight - DLOShortSideDimension
                            DLORadiusDimension = CSng((DropDimension ^ 2 + (DLOWidth / 2) ^ 2) / (2 * DropDimension))
                        End If
                End Select

                ' Limits: drop above 0 and at most half the width (a semicircle), radius at least
                ' half the width, drop at most the height, all within Padding. Example: width 60
                ' allows a drop up to 30 and a radius from 30.
                If (Valid) Then
                    'Do general error checking since an error has been encountered in autosizing.
                    'if the short side is less than or equal to 0, the DLO becomes small
                    'If short side is greather than the DLO Height, something is wrong
                    'If there is no sum of square radius found, something is wrong
                    'If the radius is greater than the largest min width and less than the longest side of the DLO, that is wrong.
                    If ((DropDimension <= 0) _
                                OrElse _
                                ((DropDimension > 0) AndAlso (DLOWidth = Single.MaxValue)) _
                                OrElse _
                                (CSSharedFunctions.NumberComparisons.GT(DropDimension, DLOWidth / 2, ntc)) _
                                OrElse _
                                (CSSharedFunctions.NumberComparisons.LT(DLORadiusDimension, DLOWidth / 2, ntc)) _
                                OrElse _
                                (CSSharedFunctions.NumberComparisons.GT(DropDimension, DLOHeight, ntc))) Then

                        'Change the radius to be equal to the old one--we do not want to create an error in this radius change.
                        Select Case newDimension.QuestionType
                            ' Only type-in and pick-list questions are reverted; a pick list gets
                            ' back the answer with the old backend name, and other question types
                            ' keep the rejected value.
                            Case QuestionTypes.Type_In
                                newDimension.Value = oldDimension.Value
                            Case QuestionTypes.PickList
                                If (Not oldDimension.CurrentAnswer Is Nothing) Then
                                    newDimension.CurrentAnswer = newDimension.Answers(oldDimension.CurrentAnswer.BackendName)
                                End If
                        End Select

                        Exit Sub
                    End If
                End If

                If (DropDimension > 0) AndAlso (DLORadiusDimension > 0) Then
                    'An error is not encountered. Not it is time to calculate the best radius value.
                    ' Notice the following: RT = R(2)L(0)/2L-L(0)
                    ' In the E and EF windows, the H = RT
                    ' In the EG windows, L=R and H=RT and B is the width of the sillhouette.
                    ' R = (L^2+L(0)^2)/(2L)

                    'Set the DLO custom drop.
                    tempDimension = sourcewindow.Dimensions("Custom Drop")
                    ' Custom Drop falls back to the main window's question when this window has
                    ' none; the quarter eyebrow handler uses only the window's own.
                    If (tempDimension Is Nothing) AndAlso (Not mainwindow Is Nothing) Then
                        tempDimension = mainwindow.Dimensions("Custom Drop")
                    End If

                    If (Not tempDimension Is Nothing) Then
                        tempDimension.Value = DropDimension
                    End If

                    'Set the DLO radius to the new radius value.
                    tempDimension = sourcewindow.Dimensions("DLO Radius")
                    If (Not tempDimension Is Nothing) Then tempDimension.Value = DLORadiusDimension

                    'Set the DLO short side to the new short side value.
                    tempDimension = sourcewindow.Dimensions("DLO Short Side")
                    If (Not tempDimension Is Nothing) Then
                        tempDimension.Value = DLOShortSideDimension
                    End If

                    If (Not sourcewindow.ParentWindowset Is Nothing) Then
                        tempDimension = sourcewindow.ParentWindowset.Dimensions("Overall DLO Short Side")

                        If (Not tempDimension Is Nothing) Then
                            tempDimension.Value = DLOShortSideDimension
                            ' The same dimension is passed as new and old after its value has been
                            ' set, so no earlier value is available to these handlers.
                            BeforeWindowSetDimensionChangeLogic(tempDimension, tempDimension, sourcewindow.ParentWindowset)
                            AfterWindowSetDimensionChangeLogic(tempDimension, tempDimension, sourcewindow.ParentWindowset)
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Window-level quarter eyebrow handler. The arc spans the full width as its half-chord: R =
    ''' (D^2 + W^2) / (2D). Example: width 30, drop 10 gives (100 + 900) / 20 = 50.
    ''' </summary>
    Private Sub QuarterEyebrowRadiusDLODimensionChangeLogic(ByVal newDimension As Dimension, ByVal oldDimension As Dimension, ByVal sourcewindow As AWindow)
        'This method is the workhorse that is called when a DLO radius dimension on a quarter or eyebrow windowset changes.
        'If the underlying DLO shape needs to be changed due to a radius change, it is handled here.

        If (Not sourcewindow Is Nothing) AndAlso (Not newDimension Is Nothing) _
            AndAlso (Not oldDimension Is Nothing) Then
            Const Padding As Double = 1.25E-05
            Dim Valid As Boolean = False
            Dim DLOShortSideDimension As Single = 0.0F
            Dim DLORadiusDimension As Single = 0.0F
            Dim DropDimension As Single = 0.0F
            Dim DLOWidth As Single = Single.MinValue
            Dim DLOHeight As Single = 0.0F
            Dim smallestRadius As Single = 0.0F
            Dim tempDimension As Dimension = Nothing
            Dim rlprops As CSSharedFunctions.RadiusDLOBoundingBoxProperties = Nothing

            ' Every LE, LT, GT and GE check below goes through this comparer, built with Padding
            ' as its tolerance.
            Dim ntc As CSSharedFunctions.ToleranceNumberComparison = New CSSharedFunctions.ToleranceNumberComparison(Padding)

            CSSharedFunctions.GetBoundingBoxForRadiusDLO(sourcewindow, rlprops)

            If (Not rlprops Is Nothing) Then
                DLOWidth = rlprops.SharedDLOWidth
                DLOHeight = rlprops.OverallHeight
                tempDimension = sourcewindow.Dimensions("DLO Short Side")
                If (Not tempDimension Is Nothing) Then DLOShortSideDimension = tempDimension.Value
                tempDimension = sourcewindow.Dimensions("DLO Radius")
                If (Not tempDimension Is Nothing) Then DLORadiusDimension = tempDimension.Value

                ' A short side of 0 or less leaves the drop at 0, which also keeps smallestRadius
                ' at 0.
                If (Not DLOWidth <= 0) AndAlso (Not DLOShortSideDimension <= 0) Then
                    DropDimension = DLOHeight - DLOShortSideDimension
                End If

                Dim W As Single = DLOWidth
                Dim H As Single = DropDimension

                If (W > 0) AndAlso (H > 0) Then
                    'Verify that H is less than D to make sure that the radius is pick for the width.
                    If (DLOWidth < DropDimension) Then
                        W = DropDimension
                        H = DLOWidth
                    End If

                    smallestRadius = CSng((H ^ 2 + 0.0 + W ^ 2) / (2 * H))
                End If

                Select Case newDimension.BackendName
                    Case "Drop", "Custom Drop" 'Ticket #1821- backendnames used for quarter eyebrow radius dlo changes.
                        'The dimension changed is the drop. We then want to find the appropriate short side and radius.

                        Valid = True

                        DropDimension = newDimension.Value
                        ' Unlike the eyebrow handler, there is no main-window lookup for Custom
                        ' Drop here.
                        If (DropDimension < 0) Then
                            'This is a large window that is repeated for map making purposes only. we should default to the custom drop value if it is available
                            tempDimension = sourcewindow.Dimensions("Custom Drop")
                            If (Not tempDimension Is Nothing) AndAlso (tempDimension.Value > 0) Then DropDimension = tempDimension.Value
                        End If

                        'Calculate the radius when the dimension is the drop.
                        DLORadiusDimension = CSng((DropDimension ^ 2 + DLOWidth ^ 2) / (2 * DropDimension))

                        'Calculate the short side when the dimension is the drop.
                        DLOShortSideDimension = DLOHeight - DropDimension
                    Case "DLO Radius Facing"
                        'Radius type is shared or individual

                        'The logic below only needs to be run if the radius direction is set to down. This is because Up is always assumed to be an "OK" value.
                        If (CSSharedFunctions.NumberComparisons.LT(DLORadiusDimension, smallestRadius, ntc) AndAlso (smallestRadius > 0)) Then
                            'The radius is currently less than the smallest radius. We need to update the short side and radius.
                            DropDimension = DLOHeight - DLOShortSideDimension
                            DLORadiusDimension = CSng((DropDimension ^ 2 + DLOWidth ^ 2) / (2 * DropDimension))
                        End If
                End Select

                ' The drop is bounded by the full width and the radius must be at least the full
                ' width, not half as in the eyebrow check. Example: width 30 allows a drop up to
                ' 30 and a radius from 30.
                If (Valid) Then
                    'Do general error checking since an error has been encountered in autosizing.
                    'If short side is greather than the DLO Height, something is wrong
                    'If there is no sum of square radius found, something is wrong
                    'If the radius is greater than the largest min width and less than the longest side of the DLO, that is wrong.
                    If ((DropDimension <= 0) _
                                OrElse _
                                ((DropDimension > 0) AndAlso (DLOWidth = Single.MaxValue)) _
                                OrElse _
                                (CSSharedFunctions.NumberComparisons.GT(DropDimension, DLOWidth, ntc)) _
                                OrElse _
                                (CSSharedFunctions.NumberComparisons.GT(DropDimension, DLOHeight, ntc)) _
                                OrElse _
                                (CSSharedFunctions.NumberComparisons.LT(DLORadiusDimension, DLOWidth, ntc))) Then

                        'Change the radius to be equal to the old one--we do not want to create an error in this radius change.
                        Select Case newDimension.QuestionType
                            Case QuestionTypes.Type_In
                                newDimension.Value = oldDimension.Value
                            Case QuestionTypes.PickList
                                If (Not oldDimension.CurrentAnswer Is Nothing) Then
                                    newDimension.CurrentAnswer = newDimension.Answers(oldDimension.CurrentAnswer.BackendName)
                                End If
                        End Select

                        Exit Sub
                    End If
                End If

                ' Only a positive drop and radius are written; otherwise the questions are left as
                ' they are.
                If (DropDimension > 0) AndAlso (DLORadiusDimension > 0) Then
                    'An error is not encountered. Not it is time to calculate the best radius value.
                    ' Notice the following: RT = R(2)L(0)/2L-L(0)
                    ' In the E and EF windows, the H = RT
                    ' In the EG windows, L=R and H=RT and B is the width of the sillhouette.
                    ' R = (L^2+L(0)^2)/(2L)

                    'Set the DLO custom drop.
                    tempDimension = sourcewindow.Dimensions("Custom Drop")
                    If (Not tempDimension Is Nothing) Then tempDimension.Value = DropDimension

                    'Set the DLO radius to the new radius value.
                    tempDimension = sourcewindow.Dimensions("DLO Radius")
                    If (Not tempDimension Is Nothing) Then tempDimension.Value = DLORadiusDimension

                    'Set the DLO short side to the new short side value.
                    tempDimension = sourcewindow.Dimensions("DLO Short Side")
                    If (Not tempDimension Is Nothing) Then
                        tempDimension.Value = DLOShortSideDimension
                    End If

                    If (Not sourcewindow.ParentWindowset Is Nothing) Then
                        tempDimension = sourcewindow.ParentWindowset.Dimensions("Overall DLO Short Side")

                        If (Not tempDimension Is Nothing) Then
                            tempDimension.Value = DLOShortSideDimension
                            BeforeWindowSetDimensionChangeLogic(tempDimension, tempDimension, sourcewindow.ParentWindowset)
                            AfterWindowSetDimensionChangeLogic(tempDimension, tempDimension, sourcewindow.ParentWindowset)
                        End If
                    End If

                End If
            End If
        End If
    End Sub

#Region "Dimension Lock/Visibility"
    ''' <summary>
    ''' Windowset filter: short side and radius show only for radius DLO windowsets; facing shows
    ''' only with the Individual Radius answer.
    ''' </summary>
    Private Sub FilterRadiusDLODimensions(ByVal sourcewindowset As ParadigmPlus.AWindowset)
        'Turn off the visibility of windowset dimensions based upon windowset shape.
        'Turn off unwanted short side and radius dimensions.
        Dim DLOTypeDimension As Dimension = Nothing
        Dim IsRadiusDLO As Boolean = False
        Dim tmp As String = ""

        IsRadiusDLO = CSSharedFunctions.WindowsetIsRadiusDLO(sourcewindowset)

        'Short Side Questions
        DLOTypeDimension = sourcewindowset.Dimensions("Overall DLO Short Side")
        If (Not DLOTypeDimension Is Nothing) Then
            DLOTypeDimension.Visible = IsRadiusDLO
            ' Short side and radius are locked exactly when the windowset has GrowSize set.
            DLOTypeDimension.Locked = sourcewindowset.GrowSize
        End If

        DLOTypeDimension = sourcewindowset.Dimensions("Overall DLO Radius")
        If (Not DLOTypeDimension Is Nothing) Then
            DLOTypeDimension.Visible = IsRadiusDLO
            DLOTypeDimension.Locked = sourcewindowset.GrowSize
        End If

        DLOTypeDimension = sourcewindowset.Dimensions("Overall Radius Type")
        If (Not DLOTypeDimension Is Nothing) Then
            ' The radius type choice appears only when the row holds more than one window and all
            ' of them are radius DLO.
            DLOTypeDimension.Visible = (IsRadiusDLO AndAlso RadiusTypesAvailable(sourcewindowset))
            DLOTypeDimension.Locked = False

            If (Not DLOTypeDimension.CurrentAnswer Is Nothing) Then
                ' tmp must be read before the facing question below. It stays "" when there is no
                ' radius type question or no answer, which hides the facing question.
                tmp = DLOTypeDimension.CurrentAnswer.BackendName
            End If
        End If

        DLOTypeDimension = sourcewindowset.Dimensions("Overall DLO Radius Facing")
        If (Not DLOTypeDimension Is Nothing) Then
            DLOTypeDimension.Visible = (IsRadiusDLO AndAlso tmp = "Individual Radius")
            DLOTypeDimension.Locked = False
        End If

    End Sub

    Private Function ShowDebugDimensions(ByVal odataaccess As Data.IDataAccess) As Boolean
        Return False
    End Function
#End Region

    Private Function RadiusTypesAvailable(ByVal sourcewindowset As ParadigmPlus.AWindowset) As Boolean
        If (Not sourcewindowset Is Nothing) Then
            If (RadiusTypesAvailable(sourcewindowset, sourcewindowset.ParentWindowGroup)) Then
                Return True
            End If
        End If

        Return False
    End Function

    Private Function RadiusTypesAvailable(ByVal SourceWindowset As ParadigmPlus.AWindowset, ByVal oWG As ParadigmPlus.AWindowGroup) As Boolean
        Dim oW As AWindow

        If (Not oWG Is Nothing) Then
            Dim windowsetInRow As WindowList = Nothing
            windowsetInRow = CSSharedFunctions.GetDLORadiusWindowsInRow(SourceWindowset, oWG, True)
            ' A lone window gets no radius type choice, and one non-radius window in the row turns
            ' it off.
            If (Not windowsetInRow Is Nothing) AndAlso (windowsetInRow.Count > 1) Then
                For Each oW In windowsetInRow
                    If (Not CSSharedFunctions.WindowIsRadiusDLO(oW)) Then
                        Return False
                    End If
                Next oW

                'At this point, all the windows that have been checked are radius DLO
                'shapes. Therefore, we want to turn on the sash drop visibility.
                Return True
            End If
        End If

        Return False
    End Function

    Private Sub FilterRadiusDLODimensions(ByVal sourcewindow As ParadigmPlus.AWindow)
        'Turn off the visibility of windowset dimensions based upon windowset shape.
        'Turn off unwanted short side and radius dimensions.
        Dim DLOTypeDimension As Dimension = Nothing
        Dim IsRadiusDLO As Boolean = False

        IsRadiusDLO = CSSharedFunctions.WindowIsRadiusDLO(sourcewindow)

        'Short DLO 
        DLOTypeDimension = sourcewindow.Dimensions("DLO Short Side")

        If (Not DLOTypeDimension Is Nothing) Then
            ' ShowDebugDimensions always returns False, so these window-level questions are always
            ' hidden and always locked.
            DLOTypeDimension.Visible = IsRadiusDLO AndAlso ShowDebugDimensions(DataAccess)
            DLOTypeDimension.Locked = True
            DLOTypeDimension.CommonLocked = CommonLock.Locked
        End If

        DLOTypeDimension = sourcewindow.Dimensions("DLO Radius")

        If (Not DLOTypeDimension Is Nothing) Then
            DLOTypeDimension.Visible = IsRadiusDLO AndAlso ShowDebugDimensions(DataAccess)
            DLOTypeDimension.Locked = True
            DLOTypeDimension.CommonLocked = CommonLock.Locked
        End If

        DLOTypeDimension = sourcewindow.Dimensions("DLO Width")

        If (Not DLOTypeDimension Is Nothing) Then
            DLOTypeDimension.Visible = IsRadiusDLO AndAlso ShowDebugDimensions(DataAccess)
            DLOTypeDimension.Locked = True
            DLOTypeDimension.CommonLocked = CommonLock.Locked
        End If

        DLOTypeDimension = sourcewindow.Dimensions("DLO Height")

        If (Not DLOTypeDimension Is Nothing) Then
            DLOTypeDimension.Visible = IsRadiusDLO AndAlso ShowDebugDimensions(DataAccess)
            DLOTypeDimension.Locked = True
            DLOTypeDimension.CommonLocked = CommonLock.Locked
        End If

        DLOTypeDimension = sourcewindow.Dimensions("DLO Shape")

        If (Not DLOTypeDimension Is Nothing) Then
            DLOTypeDimension.Visible = IsRadiusDLO AndAlso ShowDebugDimensions(DataAccess)
            DLOTypeDimension.Locked = True
            DLOTypeDimension.CommonLocked = CommonLock.Locked
        End If

        DLOTypeDimension = sourcewindow.Dimensions("Glass Shape")

        If (Not DLOTypeDimension Is Nothing) Then
            DLOTypeDimension.Visible = IsRadiusDLO AndAlso ShowDebugDimensions(DataAccess)
            DLOTypeDimension.Locked = True
            DLOTypeDimension.CommonLocked = CommonLock.Locked
        End If

        DLOTypeDimension = sourcewindow.Dimensions("Radius Type")

        If (Not DLOTypeDimension Is Nothing) Then
            ' Radius type and facing are hidden at window level whatever the shape; the
            ' windowset-level questions are the ones shown.
            DLOTypeDimension.Visible = False
            DLOTypeDimension.Locked = False
        End If

        DLOTypeDimension = sourcewindow.Dimensions("DLO Radius Facing")
        If (Not DLOTypeDimension Is Nothing) Then
            DLOTypeDimension.Visible = False
            DLOTypeDimension.Locked = False
        End If
    End Sub

#Region "Constants"
    'NOTE: The ascending values for orientation are important.
    Public Enum OffsetOrientation
        ''' <summary>
        ''' The note above asks that values keep rising in this order; they step by 5 from Vertical
        ''' to Split.
        ''' </summary>
        Vertical = 0
        Horizontal = 5
        Slanted = 10
        Split = 15
    End Enum

#End Region
End Class
