' Keeps the arched DLO of eyebrow and quarter-eyebrow windowsets consistent after queued dimension
' changes, relating Overall DLO Radius, Overall DLO Short Side and the DLO projection (drop)
' through the sagitta relation between chord, rise and radius. Each handler reads a DimensionList
' stored in the windowset's property bag under RadiusDLODimensionChangedList and dispatches each
' entry by BackendName. Width, height and the shared glass subunits come from
' CSSharedFunctions.GetBoundingBoxForRadiusDLO, and the projection is always the overall height
' minus the short side. Results are written back as dimension values and, through
' CSSharedFunctions.SetWindowDLODrop, as the drop on each subunit's main window. The list is then
' cleared and stored back so the same entries are not handled twice, while
' FillSimulatedArcRadiusDimensions routes each windowset of a wrapping to a fill routine by its
' DLO shape.
Imports System.Math
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.CommonFunctions
Imports WeltaRia.PKLibrary.SharedLibrary
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports Microsoft.VisualBasic.DateAndTime

Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing

#Region "Handle delayed dimension change"

#Region "Handle delayed dimension change for radius dlo window"

    ''' <summary>
    ''' Eyebrow variant: the arc spans the full SharedDLOWidth, so every sagitta calculation here
    ''' uses half that width as the half-chord. Nothing happens when the windowset is Nothing or its
    ''' property bag holds no change list. The working locals are declared outside the entry loop,
    ''' so values set while handling one entry are still present for the next entry and for the
    ''' windowset writeback after the Select.
    ''' </summary>
    Private Sub HandleDelayedDimensionChangeExtendedEyebrow(ByVal SourceWindowset As AWindowset, ByVal SourceWindow As AWindow)
        If SourceWindowset IsNot Nothing Then
            Dim radiusDLODimensionChangedList As DimensionList = Nothing
            Dim imposterlessBoundingProperties As CSSharedFunctions.RadiusDLOBoundingBoxProperties = Nothing
            Dim DLOShortSideInch As Single = 0
            Dim DLORadiusInch As Single = 0
            Dim DLOProjectionInch As Single = 0
            Dim updatedDimension As Dimension = Nothing
            Dim sourceMainWindow As AWindow = Nothing
            ' DirectCast leaves the variable Nothing when no item is stored, which skips all
            ' processing; an item of another type makes the cast throw.
            radiusDLODimensionChangedList = DirectCast(SharedLibrary.GetPropertyBagItem(SourceWindowset, "RadiusDLODimensionChangedList"), DimensionList)
            If radiusDLODimensionChangedList IsNot Nothing Then
                ' The bounding properties are fetched once, before the loop, so every entry in
                ' this handler works from the same SharedDLOWidth, OverallHeight and
                ' SharedGlassSubunits; each case still checks the result for Nothing before using
                ' it.
                CSSharedFunctions.GetBoundingBoxForRadiusDLO(SourceWindowset, imposterlessBoundingProperties)

                ' Entries are handled in list order, and because one entry's results can seed the
                ' next through the shared locals, the order of the queued changes affects the
                ' outcome.
                For Each sourceDimension As Dimension In radiusDLODimensionChangedList
                    'process radius dimension change    
                    Select Case sourceDimension.BackendName
                        ' An overall width change keeps the short side (or the half-in-square-out
                        ' rule) and re-derives the radius, or, when the projection is out of
                        ' range, keeps the radius and re-derives the drop.
                        Case "Overall Frame Width"
                            If imposterlessBoundingProperties IsNot Nothing AndAlso imposterlessBoundingProperties.SharedDLOWidth > 0 AndAlso imposterlessBoundingProperties.OverallHeight > 0 Then
                                updatedDimension = SourceWindowset.Dimensions("Overall DLO Short Side")
                                ' A missing Overall DLO Short Side leaves the short side at
                                ' whatever it already held, which is 0 on the first entry.
                                If updatedDimension IsNot Nothing Then
                                    DLOShortSideInch = updatedDimension.Value
                                    ' For a half-in-square-out window the stored short side is
                                    ' replaced by OverallHeight - SharedDLOWidth/2, which makes
                                    ' the projection exactly half the width. Example: height 50
                                    ' and width 40 give short side 30 and projection 20, and the
                                    ' branch below then gives radius (400+400)/40 = 20, a half
                                    ' circle.
                                    If CSSharedFunctions.CC_IsHalfInSquareOut(CType(SourceWindow, Window)) Then
                                        DLOShortSideInch = imposterlessBoundingProperties.OverallHeight - imposterlessBoundingProperties.SharedDLOWidth / 2.0F
                                    End If
                                End If

                                updatedDimension = SourceWindowset.Dimensions("Overall DLO Radius")
                                If updatedDimension IsNot Nothing Then
                                    DLORadiusInch = updatedDimension.Value
                                End If

                                If DLOShortSideInch >= 0 AndAlso imposterlessBoundingProperties.SharedDLOWidth > 0 AndAlso _
                                DLOShortSideInch >= 0 Then
                                    ' The projection is the rise of the arc, the part of the
                                    ' overall height above the short side.
                                    DLOProjectionInch = imposterlessBoundingProperties.OverallHeight - DLOShortSideInch
                                End If


                                ' Sagitta relation with half-chord c = width/2 and rise s: R =
                                ' (s^2 + c^2)/(2s). It applies only while the rise is positive and
                                ' no larger than c, so the arc is at most a half circle. Example:
                                ' width 40 and rise 10 give R = (100+400)/20 = 25.
                                If DLOProjectionInch <= imposterlessBoundingProperties.SharedDLOWidth / 2.0F AndAlso DLOProjectionInch > 0 Then
                                    '   Irregular call up to half in square, adjust radius upward.
                                    DLORadiusInch = CType(((System.Math.Pow(DLOProjectionInch, 2) + System.Math.Pow(imposterlessBoundingProperties.SharedDLOWidth / 2.0F, 2)) / (2 * DLOProjectionInch)), Single)

                                ElseIf DLORadiusInch >= imposterlessBoundingProperties.SharedDLOWidth / 2.0F Then
                                    ' Increase the DLO height for the DLO drop.
                                    DLOProjectionInch = CType((DLORadiusInch - Sqrt(System.Math.Pow(DLORadiusInch, 2) - System.Math.Pow(imposterlessBoundingProperties.SharedDLOWidth / 2.0F, 2))), Single)
                                    ' Inverse of the relation above, used when the rise is out of
                                    ' range but the radius is at least half the width: s = R -
                                    ' sqrt(R^2 - c^2). Example: R 25 and width 40 give s = 25 - 15
                                    ' = 10, and the short side becomes the remaining height.
                                    DLOShortSideInch = imposterlessBoundingProperties.OverallHeight - DLOProjectionInch

                                    '   Set any DLO eyebrow drop.
                                    sourceMainWindow = Nothing
                                    ' The new drop is pushed to the main window of every shared
                                    ' glass subunit; the False argument is passed unchanged to
                                    ' SetWindowDLODrop.
                                    For Each window As Window In imposterlessBoundingProperties.SharedGlassSubunits
                                        sourceMainWindow = SharedLibrary.GetMainWindow(window)

                                        CSSharedFunctions.SetWindowDLODrop(sourceMainWindow, DLOProjectionInch, False)
                                    Next
                                End If
                            End If
                        ' A height change starts from the stored radius: when it is positive the
                        ' rise is derived from it and the short side follows; only when the radius
                        ' is not positive is it rebuilt from the stored short side.
                        Case "Overall Frame Height"
                            If imposterlessBoundingProperties IsNot Nothing AndAlso imposterlessBoundingProperties.SharedDLOWidth > 0 AndAlso imposterlessBoundingProperties.OverallHeight > 0 Then
                                updatedDimension = SourceWindowset.Dimensions("Overall DLO Short Side")
                                If updatedDimension IsNot Nothing Then
                                    DLOShortSideInch = updatedDimension.Value
                                End If

                                updatedDimension = SourceWindowset.Dimensions("Overall DLO Radius")
                                If updatedDimension IsNot Nothing Then
                                    DLORadiusInch = updatedDimension.Value
                                End If

                                If DLORadiusInch > 0 Then
                                    ' Increase the DLO height for the DLO drop.
                                    DLOProjectionInch = CType((DLORadiusInch - Sqrt(System.Math.Pow(DLORadiusInch, 2) - System.Math.Pow(imposterlessBoundingProperties.SharedDLOWidth / 2.0F, 2))), Single)
                                    DLOShortSideInch = imposterlessBoundingProperties.OverallHeight - DLOProjectionInch
                                ElseIf DLOShortSideInch >= 0 Then
                                    If imposterlessBoundingProperties.SharedDLOWidth > 0 AndAlso DLOShortSideInch >= 0 Then
                                        DLOProjectionInch = imposterlessBoundingProperties.OverallHeight - DLOShortSideInch
                                    End If
                                    ' The radius is rebuilt from the rise taken from the stored
                                    ' short side, using the same half-width sagitta relation as
                                    ' the width case.
                                    DLORadiusInch = CType(((System.Math.Pow(DLOProjectionInch, 2) + System.Math.Pow(imposterlessBoundingProperties.SharedDLOWidth / 2.0F, 2)) / (2 * DLOProjectionInch)), Single)
                                End If
                                ' If the short side came out negative, meaning the rise is taller
                                ' than the overall height, it is clamped to 0, the rise becomes
                                ' the whole height and the radius is recomputed to fit. Example:
                                ' height 5, width 40, radius 20 give rise 20 and short side -15;
                                ' after clamping, rise 5 and radius (25+400)/10 = 42.5.
                                If DLOShortSideInch < 0 AndAlso _
                                DLORadiusInch > 0 Then
                                    DLOShortSideInch = 0
                                    If imposterlessBoundingProperties.SharedDLOWidth > 0 AndAlso DLOShortSideInch >= 0 Then
                                        DLOProjectionInch = imposterlessBoundingProperties.OverallHeight - DLOShortSideInch
                                    End If
                                    DLORadiusInch = CType(((System.Math.Pow(DLOProjectionInch, 2) + System.Math.Pow(imposterlessBoundingProperties.SharedDLOWidth / 2.0F, 2)) / (2 * DLOProjectionInch)), Single)
                                End If
                            End If
                        ' Width changes of a single frame or call change nothing in this handler;
                        ' only the writeback after the Select still runs, using values left from
                        ' earlier entries.
                        Case "Frame Width", "Call Width"

                        ' Per-subunit recalculation runs only when the windowset's GrowSize is
                        ' set; each glass subunit's own Drop, DLO Short Side and DLO Radius
                        ' dimensions are read and rewritten.
                        Case "Frame Height", "Call Height"
                            If imposterlessBoundingProperties IsNot Nothing Then
                                If SourceWindowset.GrowSize Then
                                    For Each window As AWindow In imposterlessBoundingProperties.SharedGlassSubunits
                                        'get drop
                                        ' Get the window and the main window.
                                        sourceMainWindow = SharedLibrary.GetMainWindow(window)

                                        ' The rise is reset for each subunit, so only that
                                        ' subunit's Custom Drop can supply it directly.
                                        DLOProjectionInch = 0
                                        ' Dimensions are looked up on the subunit first and fall
                                        ' back to its main window. The Custom Drop value is used
                                        ' only when the Drop dimension is visible and Custom Drop
                                        ' is positive.
                                        updatedDimension = window.Dimensions("Drop")
                                        If updatedDimension Is Nothing AndAlso sourceMainWindow IsNot Nothing Then
                                            updatedDimension = sourceMainWindow.Dimensions("Drop")
                                        End If
                                        If updatedDimension IsNot Nothing AndAlso updatedDimension.Visible Then
                                            ' Use the custom drop dimension to calculate the window position, if present.
                                            updatedDimension = window.Dimensions("Custom Drop")
                                            If updatedDimension Is Nothing AndAlso sourceMainWindow IsNot Nothing Then
                                                updatedDimension = sourceMainWindow.Dimensions("Custom Drop")
                                            End If
                                            If updatedDimension IsNot Nothing AndAlso updatedDimension.Value > 0 Then
                                                DLOProjectionInch = updatedDimension.Value
                                            End If
                                        End If

                                        'get short side
                                        updatedDimension = window.Dimensions("DLO Short Side")
                                        If updatedDimension IsNot Nothing Then
                                            DLOShortSideInch = updatedDimension.Value
                                        End If
                                        ' Get the DLO radius.
                                        updatedDimension = window.Dimensions("DLO Radius")
                                        If updatedDimension IsNot Nothing Then
                                            DLORadiusInch = updatedDimension.Value
                                        End If

                                        'recalculate projection and short side
                                        If DLOProjectionInch > 0 AndAlso imposterlessBoundingProperties.OverallHeight > 0 Then
                                            ' A known rise takes precedence: short side =
                                            ' OverallHeight - rise. Otherwise a positive short
                                            ' side gives rise = OverallHeight - short side, and
                                            ' with neither both keep the values just read.
                                            DLOShortSideInch = imposterlessBoundingProperties.OverallHeight - DLOProjectionInch
                                        ElseIf imposterlessBoundingProperties.OverallHeight > 0 AndAlso DLOShortSideInch > 0 Then
                                            DLOProjectionInch = imposterlessBoundingProperties.OverallHeight - DLOShortSideInch
                                        End If

                                        ' This is the same negative short side clamp as in the
                                        ' overall height case, with half the shared width as the
                                        ' half-chord.
                                        If DLOShortSideInch < 0 AndAlso _
                                           DLORadiusInch > 0 Then
                                            DLOShortSideInch = 0
                                            If imposterlessBoundingProperties.SharedDLOWidth > 0 AndAlso DLOShortSideInch >= 0 Then
                                                DLOProjectionInch = imposterlessBoundingProperties.OverallHeight - DLOShortSideInch
                                            End If
                                            DLORadiusInch = (System.Math.Pow(DLOProjectionInch, 2) + _
                                                                      System.Math.Pow((imposterlessBoundingProperties.SharedDLOWidth / 2.0F), 2)) / _
                                                                      (2 * DLOProjectionInch)
                                        End If

                                        'refix radius if needed
                                        If imposterlessBoundingProperties.SharedDLOWidth > 0 AndAlso DLOProjectionInch > 0 Then
                                            ' A radius below half the width cannot span the
                                            ' opening, so it is rebuilt from the rise. Example:
                                            ' width 40, rise 8 and stored radius 15 become
                                            ' (64+400)/16 = 29.
                                            If DLORadiusInch < (imposterlessBoundingProperties.SharedDLOWidth / 2.0F) Then
                                                DLORadiusInch = (System.Math.Pow(DLOProjectionInch, 2) + _
                                                              System.Math.Pow((imposterlessBoundingProperties.SharedDLOWidth / 2.0F), 2)) / _
                                                              (2 * DLOProjectionInch)
                                            End If
                                        End If

                                        'set values
                                        If DLOProjectionInch > 0 Then
                                            ' The drop is set on the main window, while the short
                                            ' side and radius are written on the subunit itself.
                                            ' Each is written only when its value is in range:
                                            ' rise and radius positive, short side not negative.
                                            sourceMainWindow = SharedLibrary.GetMainWindow(window)
                                            CSSharedFunctions.SetWindowDLODrop(sourceMainWindow, DLOProjectionInch, False)
                                        End If
                                        If DLOShortSideInch >= 0 Then
                                            updatedDimension = window.Dimensions("DLO Short Side")
                                            If updatedDimension IsNot Nothing Then
                                                updatedDimension.Value = DLOShortSideInch
                                            End If
                                        End If
                                        If DLORadiusInch > 0 Then
                                            updatedDimension = window.Dimensions("DLO Radius")
                                            If updatedDimension IsNot Nothing Then
                                                updatedDimension.Value = DLORadiusInch
                                            End If
                                        End If


                                    Next
                                End If
                            End If
                    End Select

                    ' After each entry the overall windowset dimensions are refreshed, but only
                    ' when both rise and radius are positive; the short side is written only when
                    ' it is not negative.
                    If DLOProjectionInch > 0 AndAlso DLORadiusInch > 0 Then
                        updatedDimension = SourceWindowset.Dimensions("Overall DLO Radius")
                        If updatedDimension IsNot Nothing AndAlso DLORadiusInch > 0 Then
                            updatedDimension.Value = DLORadiusInch
                        End If
                        updatedDimension = SourceWindowset.Dimensions("Overall DLO Short Side")
                        If updatedDimension IsNot Nothing AndAlso DLOShortSideInch >= 0 Then
                            updatedDimension.Value = DLOShortSideInch
                        End If
                    End If
                Next

                ' Emptying the list and storing it back marks every queued change as handled, so a
                ' later call starts with no entries.
                radiusDLODimensionChangedList.Clear()
                SharedLibrary.SetPropertyBagItem(SourceWindowset, "RadiusDLODimensionChangedList", radiusDLODimensionChangedList)

            End If
        End If
    End Sub

#End Region

#Region "Handle delayed dimension change for radius quarter dlo window"

    ''' <summary>
    ''' Quarter-eyebrow variant: most sagitta calculations here use the full SharedDLOWidth where
    ''' the eyebrow handler uses half, though the Frame Width case still uses half. The bounding
    ''' properties are fetched inside each case, so every entry reads the geometry current at that
    ''' point. The locals again persist across entries.
    ''' </summary>
    Private Sub HandleDelayedDimensionChangeExtendedQuarterEyebrow(ByVal sourceWindowSet As AWindowset)
        If sourceWindowSet IsNot Nothing Then
            Dim imposterlessBoundingProperties As CSSharedFunctions.RadiusDLOBoundingBoxProperties = Nothing
            Dim radiusDLODimensionChangedList As DimensionList = Nothing
            Dim DLOProjectionInch As Single = 0
            Dim DLOShortSideInch As Single = 0
            Dim DLORadiusInch As Single = 0
            Dim calculatedDLORadiusInch As Single = 0
            Dim updatedDimension As Dimension = Nothing
            Dim sourceMainWindow As AWindow = Nothing
            ' hTemp and vTemp are the horizontal and vertical legs fed to the radius formula, with
            ' vTemp as the divisor.
            Dim hTemp As Single
            Dim vTemp As Single

            radiusDLODimensionChangedList = DirectCast(SharedLibrary.GetPropertyBagItem(sourceWindowSet, "RadiusDLODimensionChangedList"), DimensionList)
            If radiusDLODimensionChangedList IsNot Nothing Then
                For Each sourceDimension As Dimension In radiusDLODimensionChangedList
                    'process radius dimension change    
                    Select Case sourceDimension.BackendName
                        Case "Overall Frame Width"
                            CSSharedFunctions.GetBoundingBoxForRadiusDLO(sourceWindowSet, imposterlessBoundingProperties)
                            If imposterlessBoundingProperties IsNot Nothing AndAlso imposterlessBoundingProperties.SharedDLOWidth > 0 AndAlso imposterlessBoundingProperties.OverallHeight > 0 Then
                                updatedDimension = sourceWindowSet.Dimensions("Overall DLO Short Side")
                                If updatedDimension IsNot Nothing Then
                                    DLOShortSideInch = updatedDimension.Value
                                End If

                                updatedDimension = sourceWindowSet.Dimensions("Overall DLO Radius")
                                If updatedDimension IsNot Nothing Then
                                    DLORadiusInch = updatedDimension.Value
                                End If

                                If imposterlessBoundingProperties.SharedDLOWidth > 0 AndAlso DLOShortSideInch >= 0 Then
                                    DLOProjectionInch = imposterlessBoundingProperties.OverallHeight - DLOShortSideInch
                                End If


                                'recalculate radius basing on sagitta formula
                                'R = (b^2+ c^2)/2* b
                                hTemp = imposterlessBoundingProperties.SharedDLOWidth
                                vTemp = DLOProjectionInch
                                If hTemp > 0 AndAlso vTemp > 0 Then
                                    ' The legs are swapped when the width is smaller than the
                                    ' rise, so the division is by the smaller leg. Example: width
                                    ' 10 and rise 20 give h 20, v 10 and radius (100+400)/20 = 25;
                                    ' unswapped it would be 12.5.
                                    If imposterlessBoundingProperties.SharedDLOWidth < DLOProjectionInch Then
                                        hTemp = DLOProjectionInch
                                        vTemp = imposterlessBoundingProperties.SharedDLOWidth
                                    End If
                                    calculatedDLORadiusInch = (System.Math.Pow(vTemp, 2) + 0 + _
                                                   System.Math.Pow(hTemp, 2)) / _
                                                   (2 * vTemp)
                                End If

                                ' The calculated radius only raises the stored one. It replaces it
                                ' when the rise lies in (0, width] and the stored radius is
                                ' smaller, so a larger radius already entered is kept. Example:
                                ' width 20, rise 10 and stored 20 give calculated (100+400)/20 =
                                ' 25, which replaces 20.
                                If DLOProjectionInch <= imposterlessBoundingProperties.SharedDLOWidth AndAlso DLOProjectionInch > 0 AndAlso _
                               DLORadiusInch < calculatedDLORadiusInch AndAlso calculatedDLORadiusInch > 0 Then
                                    DLORadiusInch = calculatedDLORadiusInch
                                ElseIf DLORadiusInch >= imposterlessBoundingProperties.SharedDLOWidth Then

                                End If
                            End If

                        ' An overall height change derives the rise from the stored short side and
                        ' computes the same candidate radius as the width case before choosing
                        ' which value drives the result.
                        Case "Overall Frame Height"
                            CSSharedFunctions.GetBoundingBoxForRadiusDLO(sourceWindowSet, imposterlessBoundingProperties)
                            If imposterlessBoundingProperties IsNot Nothing AndAlso imposterlessBoundingProperties.SharedDLOWidth > 0 AndAlso imposterlessBoundingProperties.OverallHeight > 0 Then
                                updatedDimension = sourceWindowSet.Dimensions("Overall DLO Short Side")
                                If updatedDimension IsNot Nothing Then
                                    DLOShortSideInch = updatedDimension.Value
                                End If

                                updatedDimension = sourceWindowSet.Dimensions("Overall DLO Radius")
                                If updatedDimension IsNot Nothing Then
                                    DLORadiusInch = updatedDimension.Value
                                End If

                                If imposterlessBoundingProperties.SharedDLOWidth > 0 AndAlso DLOShortSideInch >= 0 Then
                                    DLOProjectionInch = imposterlessBoundingProperties.OverallHeight - DLOShortSideInch
                                End If

                                'recalculate radius basing on sagitta formula
                                'R = (b^2+ c^2)/2* b
                                hTemp = imposterlessBoundingProperties.SharedDLOWidth
                                vTemp = DLOProjectionInch
                                If hTemp > 0 AndAlso vTemp > 0 Then
                                    If imposterlessBoundingProperties.SharedDLOWidth < DLOProjectionInch Then

                                        hTemp = DLOProjectionInch
                                        vTemp = imposterlessBoundingProperties.SharedDLOWidth
                                    End If
                                    calculatedDLORadiusInch = (System.Math.Pow(vTemp, 2) + 0 + _
                                                   System.Math.Pow(hTemp, 2)) / _
                                                   (2 * vTemp)
                                End If


                                ' With no positive rise, meaning the short side is at or above the
                                ' overall height, the rise is taken from the radius instead. The
                                ' radius is first raised to at least the width so the square root
                                ' stays real: s = R - sqrt(R^2 - w^2). Example: width 20 and
                                ' radius 25 give s = 25 - 15 = 10.
                                If DLOProjectionInch <= 0 Then
                                    If DLORadiusInch < imposterlessBoundingProperties.SharedDLOWidth Then
                                        DLORadiusInch = imposterlessBoundingProperties.SharedDLOWidth
                                    End If
                                    DLOProjectionInch = DLORadiusInch - Sqrt(System.Math.Pow(DLORadiusInch, 2) _
                                                                      - System.Math.Pow(imposterlessBoundingProperties.SharedDLOWidth, 2))
                                    DLOShortSideInch = imposterlessBoundingProperties.OverallHeight - DLOProjectionInch
                                ElseIf (DLORadiusInch > 0) AndAlso (DLORadiusInch < calculatedDLORadiusInch) AndAlso _
                                                     (calculatedDLORadiusInch > 0) Then
                                    ' Otherwise a positive stored radius smaller than the
                                    ' calculated one is raised to it; a non-positive stored radius
                                    ' is left unchanged here.
                                    DLORadiusInch = calculatedDLORadiusInch
                                End If
                                ' This is the negative short side clamp with the full width as the
                                ' chord leg. Example: height 5 and width 20 give rise 5 and radius
                                ' (25+400)/10 = 42.5.
                                If DLOShortSideInch < 0 AndAlso _
                                DLORadiusInch > 0 Then
                                    DLOShortSideInch = 0
                                    If imposterlessBoundingProperties.SharedDLOWidth > 0 AndAlso DLOShortSideInch >= 0 Then
                                        DLOProjectionInch = imposterlessBoundingProperties.OverallHeight - DLOShortSideInch
                                    End If
                                    DLORadiusInch = (System.Math.Pow(DLOProjectionInch, 2) + _
                                                     System.Math.Pow((imposterlessBoundingProperties.SharedDLOWidth), 2)) / _
                                                     (2 * DLOProjectionInch)
                                End If

                            End If
                        ' Frame and call width changes are handled per subunit when GrowSize is
                        ' set, with the same read, derive and write steps as the eyebrow handler.
                        ' Half the width is the chord leg in both the clamp and the minimum-radius
                        ' check.
                        Case "Frame Width", "Call Width"
                            CSSharedFunctions.GetBoundingBoxForRadiusDLO(sourceWindowSet, imposterlessBoundingProperties)
                            If imposterlessBoundingProperties IsNot Nothing Then
                                If sourceWindowSet.GrowSize Then
                                    For Each window As AWindow In imposterlessBoundingProperties.SharedGlassSubunits
                                        'get drop
                                        ' Get the window and the main window.
                                        sourceMainWindow = SharedLibrary.GetMainWindow(window)

                                        ' The rise is not reset before this lookup. When no
                                        ' visible Drop with a positive Custom Drop exists, the
                                        ' value left from the previous subunit or entry is what
                                        ' the derivation below uses.
                                        updatedDimension = window.Dimensions("Drop")
                                        If updatedDimension Is Nothing AndAlso sourceMainWindow IsNot Nothing Then
                                            updatedDimension = sourceMainWindow.Dimensions("Drop")
                                        End If
                                        If updatedDimension IsNot Nothing AndAlso updatedDimension.Visible Then
                                            ' Use the custom drop dimension to calculate the window position, if present.
                                            updatedDimension = window.Dimensions("Custom Drop")
                                            If updatedDimension Is Nothing AndAlso sourceMainWindow IsNot Nothing Then
                                                updatedDimension = sourceMainWindow.Dimensions("Custom Drop")
                                            End If
                                            If updatedDimension IsNot Nothing AndAlso updatedDimension.Value > 0 Then
                                                DLOProjectionInch = updatedDimension.Value
                                            End If
                                        End If

                                        'get short side
                                        updatedDimension = window.Dimensions("DLO Short Side")
                                        If updatedDimension IsNot Nothing Then
                                            DLOShortSideInch = updatedDimension.Value
                                        End If
                                        ' Get the DLO radius.
                                        updatedDimension = window.Dimensions("DLO Radius")
                                        If updatedDimension IsNot Nothing Then
                                            DLORadiusInch = updatedDimension.Value
                                        End If

                                        'recalculate projection and short side
                                        If DLOProjectionInch > 0 AndAlso imposterlessBoundingProperties.OverallHeight > 0 Then
                                            DLOShortSideInch = imposterlessBoundingProperties.OverallHeight - DLOProjectionInch
                                        ElseIf imposterlessBoundingProperties.OverallHeight > 0 AndAlso DLOShortSideInch > 0 Then
                                            DLOProjectionInch = imposterlessBoundingProperties.OverallHeight - DLOShortSideInch
                                        End If

                                        If DLOShortSideInch < 0 AndAlso _
                                           DLORadiusInch > 0 Then
                                            DLOShortSideInch = 0
                                            If imposterlessBoundingProperties.SharedDLOWidth > 0 AndAlso DLOShortSideInch >= 0 Then
                                                DLOProjectionInch = imposterlessBoundingProperties.OverallHeight - DLOShortSideInch
                                            End If
                                            DLORadiusInch = (System.Math.Pow(DLOProjectionInch, 2) + _
                                                             System.Math.Pow((imposterlessBoundingProperties.SharedDLOWidth / 2.0F), 2)) / _
                                                             (2 * DLOProjectionInch)
                                        End If


                                        'refix radius if needed
                                        If imposterlessBoundingProperties.SharedDLOWidth > 0 AndAlso DLOProjectionInch > 0 Then
                                            If DLORadiusInch < (imposterlessBoundingProperties.SharedDLOWidth / 2.0F) Then
                                                DLORadiusInch = (System.Math.Pow(DLOProjectionInch, 2) + _
                                                              System.Math.Pow((imposterlessBoundingProperties.SharedDLOWidth / 2.0F), 2)) / _
                                                              (2 * DLOProjectionInch)
                                            End If
                                        End If

                                        'set values
                                        If DLOProjectionInch > 0 Then
                                            sourceMainWindow = SharedLibrary.GetMainWindow(window)
                                            CSSharedFunctions.SetWindowDLODrop(sourceMainWindow, DLOProjectionInch, False)
                                        End If
                                        If DLOShortSideInch >= 0 Then
                                            updatedDimension = window.Dimensions("DLO Short Side")
                                            If updatedDimension IsNot Nothing Then
                                                updatedDimension.Value = DLOShortSideInch
                                            End If
                                        End If
                                        If DLORadiusInch > 0 Then
                                            updatedDimension = window.Dimensions("DLO Radius")
                                            If updatedDimension IsNot Nothing Then
                                                updatedDimension.Value = DLORadiusInch
                                            End If
                                        End If


                                    Next
                                End If
                            End If

                        ' Frame and call height changes follow the same per-subunit steps, but the
                        ' clamp and the minimum-radius check use the full SharedDLOWidth, so here
                        ' the radius must reach the whole width.
                        Case "Frame Height", "Call Height"
                            CSSharedFunctions.GetBoundingBoxForRadiusDLO(sourceWindowSet, imposterlessBoundingProperties)
                            If imposterlessBoundingProperties IsNot Nothing Then
                                If sourceWindowSet.GrowSize Then
                                    For Each window As AWindow In imposterlessBoundingProperties.SharedGlassSubunits
                                        'get drop
                                        ' Get the window and the main window.
                                        sourceMainWindow = SharedLibrary.GetMainWindow(window)

                                        updatedDimension = window.Dimensions("Drop")
                                        If updatedDimension Is Nothing AndAlso sourceMainWindow IsNot Nothing Then
                                            updatedDimension = sourceMainWindow.Dimensions("Drop")
                                        End If
                                        If updatedDimension IsNot Nothing AndAlso updatedDimension.Visible Then
                                            ' Use the custom drop dimension to calculate the window position, if present.
                                            updatedDimension = window.Dimensions("Custom Drop")
                                            If updatedDimension Is Nothing AndAlso sourceMainWindow IsNot Nothing Then
                                                updatedDimension = sourceMainWindow.Dimensions("Custom Drop")
                                            End If
                                            If updatedDimension IsNot Nothing AndAlso updatedDimension.Value > 0 Then
                                                DLOProjectionInch = updatedDimension.Value
                                            End If
                                        End If

                                        'get short side
                                        updatedDimension = window.Dimensions("DLO Short Side")
                                        If updatedDimension IsNot Nothing Then
                                            DLOShortSideInch = updatedDimension.Value
                                        End If
                                        ' Get the DLO radius.
                                        updatedDimension = window.Dimensions("DLO Radius")
                                        If updatedDimension IsNot Nothing Then
                                            DLORadiusInch = updatedDimension.Value
                                        End If

                                        'recalculate projection and short side
                                        If DLOProjectionInch > 0 AndAlso imposterlessBoundingProperties.OverallHeight > 0 Then
                                            DLOShortSideInch = imposterlessBoundingProperties.OverallHeight - DLOProjectionInch
                                        ElseIf imposterlessBoundingProperties.OverallHeight > 0 AndAlso DLOShortSideInch > 0 Then
                                            DLOProjectionInch = imposterlessBoundingProperties.OverallHeight - DLOShortSideInch
                                        End If


                                        'refix radius if needed
                                        If DLOShortSideInch < 0 AndAlso _
                                        DLORadiusInch > 0 Then
                                            DLOShortSideInch = 0
                                            If imposterlessBoundingProperties.SharedDLOWidth > 0 AndAlso DLOShortSideInch >= 0 Then
                                                DLOProjectionInch = imposterlessBoundingProperties.OverallHeight - DLOShortSideInch
                                            End If
                                            DLORadiusInch = (System.Math.Pow(DLOProjectionInch, 2) + _
                                                          System.Math.Pow((imposterlessBoundingProperties.SharedDLOWidth), 2)) / _
                                                          (2 * DLOProjectionInch)
                                        End If

                                        If imposterlessBoundingProperties.SharedDLOWidth > 0 AndAlso DLOProjectionInch > 0 Then
                                            ' Example: width 20, rise 10 and stored radius 15,
                                            ' which is below 20, give (100+400)/20 = 25.
                                            If DLORadiusInch < (imposterlessBoundingProperties.SharedDLOWidth) Then
                                                DLORadiusInch = (System.Math.Pow(DLOProjectionInch, 2) + _
                                                              System.Math.Pow((imposterlessBoundingProperties.SharedDLOWidth), 2)) / _
                                                              (2 * DLOProjectionInch)
                                            End If
                                        End If

                                        'set values
                                        If DLOProjectionInch > 0 Then
                                            sourceMainWindow = SharedLibrary.GetMainWindow(window)
                                            CSSharedFunctions.SetWindowDLODrop(sourceMainWindow, DLOProjectionInch, False)
                                        End If
                                        If DLOShortSideInch >= 0 Then
                                            updatedDimension = window.Dimensions("DLO Short Side")
                                            If updatedDimension IsNot Nothing Then
                                                updatedDimension.Value = DLOShortSideInch
                                            End If
                                        End If
                                        If DLORadiusInch > 0 Then
                                            updatedDimension = window.Dimensions("DLO Radius")
                                            If updatedDimension IsNot Nothing Then
                                                updatedDimension.Value = DLORadiusInch
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                    End Select

                    ' The overall radius is written under the outer check that it is positive; the
                    ' short side is written only when it is not negative.
                    If DLOProjectionInch > 0 AndAlso DLORadiusInch > 0 Then
                        updatedDimension = sourceWindowSet.Dimensions("Overall DLO Radius")
                        If updatedDimension IsNot Nothing Then
                            updatedDimension.Value = DLORadiusInch
                        End If
                        updatedDimension = sourceWindowSet.Dimensions("Overall DLO Short Side")
                        If updatedDimension IsNot Nothing AndAlso DLOShortSideInch >= 0 Then
                            updatedDimension.Value = DLOShortSideInch
                        End If
                    End If
                Next

                ' As in the eyebrow handler, clearing and storing back marks the queued changes as
                ' processed.
                radiusDLODimensionChangedList.Clear()
                SharedLibrary.SetPropertyBagItem(sourceWindowSet, "RadiusDLODimensionChangedList", radiusDLODimensionChangedList)

            End If
        End If
    End Sub

#End Region

#End Region

#Region " Fill Values in Dimension Fields "
    ''' <summary>
    ''' Does nothing unless SourceWindow is the last entry of the wrapping's Windows, so calls made
    ''' for the wrapping's other windows return without work.
    ''' </summary>
    Private Sub FillSimulatedArcRadiusDimensions(ByVal SourceWindow As AWindow, ByVal sourceWrap As AVSAWrapping)
        If sourceWrap IsNot Nothing AndAlso SourceWindow IsNot Nothing AndAlso _
       sourceWrap.Windows(sourceWrap.Windows.Count - 1) Is SourceWindow Then

            'get all windowsets from the wrapping
            Dim sourceWindowsetArray As New WindowSetList
            ' Windows without a parent windowset are skipped, and each windowset is collected once
            ' even when several wrapped windows belong to it, so each is filled once per call.
            For Each wrappedWindow As AWindow In sourceWrap.Windows
                If wrappedWindow.ParentWindowset IsNot Nothing Then
                    If Not sourceWindowsetArray.Contains(wrappedWindow.ParentWindowset) Then
                        ' Add the windowset into the array list if it is not already present.
                        sourceWindowsetArray.Add(wrappedWindow.ParentWindowset)
                    End If
                End If
            Next


            For Each sourceWindowSet As AWindowset In sourceWindowsetArray
                ' Only the eyebrow and quarter-eyebrow radius shapes are filled; windowsets of any
                ' other DLO shape are passed over.
                Dim eShape As WindowTypes = CSSharedFunctions.WindowsetDLOShape(sourceWindowSet)
                Select Case eShape
                    Case WindowTypes.ctVSEyebrowRadius
                        FillExtendedEyebrowDLORadiusDimensions(sourceWindowSet)
                    Case WindowTypes.ctVSQuarterEyebrowRadius
                        FillExtendedQuarterEyebrowDLORadiusDimensions(sourceWindowSet)
                End Select
            Next
        End If
    End Sub
#End Region


End Class
