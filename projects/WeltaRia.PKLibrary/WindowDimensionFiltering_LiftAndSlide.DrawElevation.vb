' Draws the front elevation of a sliding-type door opening and keeps each panel's glass list in
' step with the drawing. DrawElevation walks the glass-panel sub units in order, working out a
' shared draw-order value (zROrder) from the unit's hinging so that overlapping panels stack
' correctly. For each panel it either adds slab, glass, daylight-opening and arrow layers, or, for
' stile-and-rail overlap products, passes that order to UpdateOverlappingStilesAndRails; the outer
' frame is drawn last. GetPanelToGlassOffset supplies the panel-to-glass inset. GetPanelType,
' GetPanelHinging and GetOverallTopRailWidth read unit questions, chosen by product name, to
' classify a panel, find its operation or size its top rail.
Imports WeltaRia.VSACommon
Imports ZALDETIA.Controls.RenderControl.Primes

Imports WeltaRia
Partial Public Class WindowDimensionFiltering_LiftAndSlide
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Runs in a fixed order: clear old primes (except for overlap products), draw or update each
    ''' panel, draw the outer frame, then rebuild window.glass from the panels' glass unless the
    ''' sliding-to-stile-and-rail workflow applies.
    ''' </summary>
    Public Sub DrawElevation(ByVal window As AWindow)
        ' Overlap products keep their existing primes; for all others ClearAllPrimes empties the
        ' window and, recursively, every sub unit.
        If Not CSSharedFunctions.IsStileAndRailOverlapProduct(window) Then
            ClearAllPrimes(window)
        End If


        Dim bUnusualElevations As Boolean

        Dim counter As Integer


        'construct overall opening shape - to use as a starting point for both the indivdual panel drawing, and the overall opening.
        Dim oOuterFrame As New GeneralShapeParametric
        ' Generated before the loop but drawn only after it, so the frame layers reach window.oPC
        ' after every panel layer.
        oOuterFrame.GenerateFromWindow(window)

        'get original sub units upon which slices were created
        Dim oPanels As WindowList = window.SubUnits.GetByType(SubUnitTypes.GlassPanel)

        'determine type of lift and slide door that it is.
        Dim bMultislide As Boolean = CSSharedFunctions.CC_IsMultiSlide(window)
        Dim bSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(window)
        Dim bLiftAndSlide As Boolean = CSSharedFunctions.CC_IsLiftandSlide(window)
        Dim bAllStat As Boolean = CSSharedFunctions.CC_IsAllStat(window)

        'get the stacking direction to understand our drawing order.
        Dim sStackingDirection As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Stacking Direction")


        'work out the panel hinging to understand our z-order
        Dim zROrder As Single = 0

        counter = 0
        ' Read once for the whole loop; when true, no panel layers or glass records are made and
        ' each panel only receives its draw order.
        bUnusualElevations = CSSharedFunctions.IsStileAndRailOverlapProduct(window)
        ' counter is the panel's 1-based position in oPanels and indexes one character of the
        ' hinging string per panel; zROrder is never reset inside the loop, so each panel's order
        ' depends on the panels before it.
        For Each win As AWindow In oPanels
            counter += 1
            Dim bIsMultiSlideDoor As Boolean = False


            If bMultislide Then
                bIsMultiSlideDoor = True
                Dim sHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Hinging")
                ' Single, so the comparisons below against counter are numeric.
                Dim iNumLeftPanels As Single = CSSharedFunctions.CustomValue("ReturnMultiSlideDoor_NumberOfLeftPanels", window.ParentCommon, window)

                ' Multi-slide trace with 4 panels, 2 left panels and hinging other than
                ' "RL-PL"/"RL-PR": panel 1 gets 4, panel 2 steps down to 3, panel 3 (left count +
                ' 1) keeps 3 through the GoTo, and panel 4 steps up to 4.
                If counter = 1 Then
                    zROrder = oPanels.Count
                ElseIf counter = iNumLeftPanels + 1 And sHinging <> "RL-PL" And sHinging <> "RL-PR" Then
                    ' The GoTo skips only the order change. The panel is still drawn below, using
                    ' the order of the panel before it.
                    GoTo NextLoopIteration
                ElseIf counter <= iNumLeftPanels Or sHinging = "RL-PR" Then
                    zROrder -= 1
                Else
                    zROrder += 1
                End If
            ElseIf bSlidingDoor Then
                bIsMultiSlideDoor = True
                Dim sHinging As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Hinging")
                ' Mid is 1-based like counter. A position past the end of the string gives "",
                ' which matches no pair below, so the order steps up.
                Dim sAdjustedHinging As String = Mid(sHinging, counter, 1)
                If counter = 1 Then
                    zROrder = oPanels.Count
                Else
                    Dim sPrevHinging As String = Mid(sHinging, counter - 1, 1)
                    ' F and S next to each other, or two A's, keep the previous order; F or S
                    ' followed by A steps down; any other pair steps up. Example "FAF": 3, then 2,
                    ' then 3.
                    If (sPrevHinging = "F" And sAdjustedHinging = "S") Or (sPrevHinging = "S" And sAdjustedHinging = "F") Or (sPrevHinging = "A" And sAdjustedHinging = "A") Then
                        'do nothing
                    ElseIf (sPrevHinging = "F" Or sPrevHinging = "S") And sAdjustedHinging = "A" Then
                        zROrder -= 1
                    Else
                        zROrder += 1
                    End If
                End If
            ElseIf bLiftAndSlide Then
                bIsMultiSlideDoor = True
                ' Lift-and-slide takes its hinging string from the custom "ReturnLSUnitHinging"
                ' value rather than the Hinging question.
                Dim sHinging As String = CSSharedFunctions.CustomString("ReturnLSUnitHinging", window.ParentCommon, window)
                Dim sAdjustedHinging As String = Mid(sHinging, counter, 1)
                If counter = 1 Then
                    zROrder = oPanels.Count
                Else
                    Dim sPrevHinging As String = Mid(sHinging, counter - 1, 1)
                    ' L followed by R, or A followed by A, keeps the previous panel's order; every
                    ' other pair goes through the step-down test below before falling to a
                    ' step-up.
                    If (sPrevHinging = "L" And sAdjustedHinging = "R") Or (sPrevHinging = "A" And sAdjustedHinging = "A") Then
                        'do nothing
                        GoTo NextLoopIteration
                    ElseIf (bAllStat And (sStackingDirection = "Stack Left to Right - ISV" Or (sStackingDirection = "Stack to Center" And counter > Math.Ceiling(oPanels.Count / 2)))) Or (sPrevHinging = "A" And sAdjustedHinging = "L") Or (sPrevHinging = "R" And sAdjustedHinging = "S") Or (sPrevHinging = "R" And sAdjustedHinging = "R") Then
                        ' With bAllStat, "Stack Left to Right - ISV" steps every later panel down.
                        ' "Stack to Center" steps down only panels past Math.Ceiling(count / 2);
                        ' with 5 panels, that is panels 4 and 5.
                        zROrder -= 1
                    Else
                        ' Trace "LLRR", not all-stat: panel 1 gets 4, then 5 (L,L), 5 (L,R), and 4
                        ' (R,R).
                        zROrder += 1
                    End If
                End If
            End If

NextLoopIteration:

            If Not bUnusualElevations Then

                Dim oIndividualPanel As New GeneralShapeParametric
                oIndividualPanel.GenerateFromWindow(win)
                ' Layers are added only for a valid shape. The glass below is derived from
                ' oIndividualPanel in either case.
                If (oIndividualPanel.ValidForDrawing) Then


                    oIndividualPanel.DrawingSettings.LayerName = "Slab"
                    For Each oLayer In oIndividualPanel.DrawMeLayers()
                        ' Only panels of the three sliding types get zROrder and the overlap-stile
                        ' image fill on every DrawRegion prime; other products keep each layer's
                        ' own order and fill.
                        If bIsMultiSlideDoor = True Then oLayer.DrawOrder = zROrder


                        If bIsMultiSlideDoor = True Then
                            For Each oPrime As DrawRegion In oLayer.oPrimes


                                oPrime.SetImage("\\fileserver.example\Milenix\Images\General\OverlapStileFill.jpg")
                            Next
                        End If

                        win.oPC.AddLayer(oLayer)
                    Next
                End If

                Dim oGlassPanel As New GenericGlassParametric
                oGlassPanel.DrawingSettings.LayerName = "Glass"
                ' The glass is the panel shape inset by GetPanelToGlassOffset. The daylight
                ' opening is that glass inset again by GetPanelDLOOffset and given no fill, so
                ' only its outline shows.
                oGlassPanel.CopyFromExisting(oIndividualPanel.GenerateOffsetShape(GetPanelToGlassOffset(win)))
                oGlassPanel.DLO = oGlassPanel.GenerateOffsetShape(GetPanelDLOOffset(win))
                oGlassPanel.DLO.DrawingSettings.LayerName = "Daylight Opening"
                oGlassPanel.DLO.FillStyle = PrimeFill.Empty
                If bIsMultiSlideDoor = True Then
                    oGlassPanel.DLO.DrawOrder = zROrder
                    oGlassPanel.DrawOrder = zROrder
                End If
                Dim Adorn As SlidingOperationAdorner.SlidingDirections
                ' None means no arrow adorner is added at all.
                Adorn = GetArrowDirection(win)
                If Adorn <> SlidingOperationAdorner.SlidingDirections.None Then
                    'Draw the Arrow in the Window
                    oGlassPanel.Adorners.Add("Arrow", New SlidingOperationAdorner(oGlassPanel, Adorn))
                    ' The arrow is sized from the glass: 36 by 80 glass gives a 9 by 8 arrow.
                    ' Recalculate runs after size and fill are set so it can use them.
                    oGlassPanel.Adorners("Arrow").Width = oGlassPanel.Width / 4
                    oGlassPanel.Adorners("Arrow").Height = oGlassPanel.Height / 10
                    oGlassPanel.Adorners("Arrow").FillStyle = PrimeFill.Solid
                    oGlassPanel.Adorners("Arrow").Recalculate()
                End If

                If (oGlassPanel.ValidForDrawing) Then
                    For Each oLayer In oGlassPanel.DrawMeLayers()
                        win.oPC.AddLayer(oLayer)
                    Next

                End If

                ' A panel's existing first glass is reused. A new glass is numbered by the
                ' panel's 1-based position in oPanels, and it is only added after
                ' UpdateZALDETIAGlass has filled it.
                Dim bIsNewGlass As Boolean = False
                Dim oZALDETIAGlass As WeltaRia.Glass
                If win.glass.Count = 0 Then
                    oZALDETIAGlass = New WeltaRia.Glass(oPanels.IndexOf(win) + 1)
                    bIsNewGlass = True
                Else
                    oZALDETIAGlass = win.glass(0)
                End If
                oGlassPanel.UpdateZALDETIAGlass(oZALDETIAGlass)


                If bIsNewGlass Then win.glass.Add(oZALDETIAGlass)
            Else
                ' sourcePanel is the current panel, found by position, and CInt turns the
                ' whole-number order into the Integer the update takes.
                If counter - 1 < oPanels.Count Then
                    Dim sourcePanel As AWindow = oPanels(counter - 1)
                    UpdateOverlappingStilesAndRails(sourcePanel, CInt(zROrder))
                End If
            End If

        Next

        'and draw the overall opening
        If oOuterFrame.ValidForDrawing Then

            ' Every frame layer is renamed before it is added to the parent window's own picture,
            ' not to a panel's.
            For Each oLayer As LayerContainer In oOuterFrame.DrawMeLayers()
                oLayer.sLayerName = "Outside of Frame"
                window.oPC.AddLayer(oLayer)
            Next
        End If

        ' Clearing first and then appending each panel's glass in oPanels order makes window.glass
        ' the union of the panel lists; panels with no glass add nothing.
        If Not CSSharedFunctions.CC_RunSlidingDoorToStileAndRailDoorWorkflows(CType(window, WeltaRia.Window)) Then
            window.glass.Clear()
            For Each oSubUnit As WeltaRia.AWindow In oPanels
                window.glass.AddRange(oSubUnit.glass)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each side starts at 1 and is replaced by its lookup result unless that result is -999999,
    ''' which keeps the default. Example: left 0.5 and the rest -999999 give (0.5, 1, 1, 1).
    ''' </summary>
    Private Function GetPanelToGlassOffset(ByVal oPanel As WeltaRia.AWindow) As OffsetSettings


        Dim Left As Double = 1
        Dim Right As Double = 1
        Dim Head As Double = 1
        Dim Sill As Double = 1
        Dim ReturnVal As Double


        ReturnVal = CSGetPanelLeftSideGlassOffset(oPanel)
        If ReturnVal <> -999999 Then
            Left = ReturnVal
        End If


        ReturnVal = CSGetPanelRightSideGlassOffset(oPanel)
        If ReturnVal <> -999999 Then
            Right = ReturnVal
        End If


        ReturnVal = CSGetPanelHeadGlassOffset(oPanel)
        If ReturnVal <> -999999 Then
            Head = ReturnVal
        End If


        ReturnVal = CSGetPanelSillGlassOffset(oPanel)
        If ReturnVal <> -999999 Then
            Sill = ReturnVal
        End If


        Return New OffsetSettings(Left, Right, Head, Sill)
    End Function

    ''' <summary>
    ''' Depth-first clear of the window and all its descendants. Each sub unit is taken as a
    ''' WeltaRia.Window by the typed loop variable.
    ''' </summary>
    Private Sub ClearAllPrimes(ByVal oWindow As WeltaRia.Window)
        oWindow.oPC.ClearPrimes()
        For Each oSubWindow As WeltaRia.Window In oWindow.SubUnits
            ClearAllPrimes(oSubWindow)
        Next
    End Sub

    ''' <summary>
    ''' Returns "" for products other than the two cases below. Lift-and-slide and multi-slide
    ''' panels use an attribute lookup; folding panels are classified by their position among the
    ''' left and right panel counts.
    ''' </summary>
    Private Function GetPanelType(ByVal oW As WeltaRia.Window) As String
        Dim sPanelName As String = oW.SubUnitName
        ' Turns "Slab n" into "Panel n", the form the lookups and the index parsing below expect.
        sPanelName = Replace(sPanelName, "Slab", "Panel")

        GetPanelType = ""
        Select Case CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, CType(oW, Window))
            Case "Lift and Slide Door", "Multi Slide Door"
                Dim sDirection As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oW.ParentWindow, "Unit", "Stacking Direction")
                Dim sHinging As String = CSSharedFunctions.CustomString("ReturnLSUnitHinging", oW.ParentWindow.ParentCommon, oW.ParentWindow)
                ' Table "149" is used for any stacking direction except "Stack to Center", which
                ' uses "150"; both are keyed by unit hinging and panel name.
                If sDirection <> "Stack to Center" Then
                    GetPanelType = CommonConstants.PK_LookupAttribute(oW, "149", sHinging, sPanelName, "-")
                Else
                    GetPanelType = CommonConstants.PK_LookupAttribute(oW, "150", sHinging, sPanelName, "-")
                End If
                If Len(GetPanelType) = 0 Then GetPanelType = "Not Specified"
            Case "Folding Door", "Folding Window"
                Dim iMaxPanels As Single
                If oW.ParentWindowset IsNot Nothing Then
                    ' iMaxPanels stays 0 when there is no windowset or no "Number of Panels Wide"
                    ' question.
                    If oW.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") IsNot Nothing Then
                        iMaxPanels = oW.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
                    End If
                End If
                Dim sNumberOfLeftPanels As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oW.ParentWindow, "Unit", "Number Of Left Panels")
                Dim sNumberOfRightPanels As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oW.ParentWindow, "Unit", "Number Of Right Panels")
                ' Non-numeric counts become 0, so the CDbl calls below cannot fail on them.
                If Not IsNumeric(sNumberOfLeftPanels) Then
                    sNumberOfLeftPanels = "0"
                End If
                If IsNumeric(sNumberOfRightPanels) = False Then
                    sNumberOfRightPanels = "0"
                End If
                Dim iCurrentPanelIndex As Integer = 0
                ' A name that does not parse leaves the index at 0.
                If sPanelName.Contains("Panel ") Then
                    If IsNumeric(sPanelName.Replace("Panel ", "")) Then
                        iCurrentPanelIndex = CInt(sPanelName.Replace("Panel ", ""))
                    End If
                End If

                ' Trace with 6 wide, 2 left and 4 right: panel 6 (last, right side) and panel 1 (1
                ' + 4 ≠ 6) are END_STAT, panels 2 and 3 meet as MTG_ACT, and panels 4 and 5 are
                ' INTRLCK_ACT.
                If (iCurrentPanelIndex = iMaxPanels And CDbl(sNumberOfRightPanels) > 0) Or (iCurrentPanelIndex = 1 And CDbl(sNumberOfLeftPanels) > 0 And (iCurrentPanelIndex + CDbl(sNumberOfRightPanels)) <> iMaxPanels) Then
                    GetPanelType = "END_STAT"
                ElseIf iCurrentPanelIndex = CDbl(sNumberOfLeftPanels) Or (iCurrentPanelIndex = CDbl(sNumberOfLeftPanels) + 1 And CDbl(sNumberOfRightPanels) > 0) Then
                    GetPanelType = "MTG_ACT"
                ElseIf iCurrentPanelIndex = 1 And CDbl(sNumberOfRightPanels) = iMaxPanels Then
                    GetPanelType = "MTG_ACT"
                Else
                    GetPanelType = "INTRLCK_ACT"
                End If

        End Select
    End Function


    ''' <summary>
    ''' For lift-and-slide and multi-slide, panels 1 to 10 read the matching "nth Sash Operation"
    ''' answer from the parent window; any other name leaves "".
    ''' </summary>
    Private Function GetPanelHinging(ByVal SourcePanel As AWindow) As String
        Dim sPanelName As String = SourcePanel.SubUnitName
        sPanelName = Replace(sPanelName, "Slab", "Panel")

        GetPanelHinging = ""
        Select Case CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, CType(SourcePanel, Window))
            Case "Lift and Slide Door", "Multi Slide Door"
                Select Case sPanelName
                    Case "Panel 1"
                        GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "1st Sash Operation", False)
                    Case "Panel 2"
                        GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "2nd Sash Operation", False)
                    Case "Panel 3"
                        GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "3rd Sash Operation", False)
                    Case "Panel 4"
                        GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "4th Sash Operation", False)
                    Case "Panel 5"
                        GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "5th Sash Operation", False)
                    Case "Panel 6"
                        GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "6th Sash Operation", False)
                    Case "Panel 7"
                        GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "7th Sash Operation", False)
                    Case "Panel 8"
                        GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "8th Sash Operation", False)
                    Case "Panel 9"
                        GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "9th Sash Operation", False)
                    Case "Panel 10"
                        GetPanelHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "10th Sash Operation", False)
                End Select
            Case "Folding Door", "Folding Window"
                Dim iMaxPanels As Single
                If SourcePanel.ParentWindow.ParentWindowset IsNot Nothing Then
                    If SourcePanel.ParentWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") IsNot Nothing Then
                        iMaxPanels = SourcePanel.ParentWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
                    End If
                End If
                Dim sNumberOfLeftPanels As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "Number Of Left Panels")
                Dim sNumberOfRightPanels As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourcePanel.ParentWindow, "Unit", "Number Of Right Panels")
                If Not IsNumeric(sNumberOfLeftPanels) Then
                    sNumberOfLeftPanels = "0"
                End If
                If IsNumeric(sNumberOfRightPanels) = False Then
                    sNumberOfRightPanels = "0"
                End If
                Dim iCurrentPanelIndex As Integer = 0
                If sPanelName.Contains("Panel ") Then
                    If IsNumeric(sPanelName.Replace("Panel ", "")) Then
                        iCurrentPanelIndex = CInt(sPanelName.Replace("Panel ", ""))
                    End If
                End If

                ' Folding panels are "L" up to the left-panel count and "R" after it; with 2 left
                ' panels, panels 1–2 are L and 3 onward R. An unparsed name (index 0) gives "L".
                If iCurrentPanelIndex <= CDbl(sNumberOfLeftPanels) Then
                    GetPanelHinging = "L"
                Else
                    GetPanelHinging = "R"
                End If

        End Select
    End Function
    ''' <summary>
    ''' Returns 0 unless the product is "Multi Slide Door". The first glass sub unit whose "Specify
    ''' Top Rail" answer matches a case decides the width; if none matches, the series default
    ''' stays.
    ''' </summary>
    Public Function GetOverallTopRailWidth(ByVal SourcePanel As AWindow) As Single
        Dim TopRail As Single
        TopRail = 0
        Dim oWindow As WeltaRia.Window
        oWindow = CType(SourcePanel, WeltaRia.Window)
        ' Climbs to the top-level window, whose series name and corner status choose the defaults
        ' below.
        Do Until oWindow.ParentWindow Is Nothing
            oWindow = oWindow.ParentWindow
        Loop

        Dim bCorner As Boolean = CSSharedFunctions.CC_IsCornerSection(oWindow)


        Select Case CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, CType(SourcePanel, Window))
            Case "Multi Slide Door"
                If oWindow.SeriesName.Contains("VistaLuxe") = True Then
                    TopRail = 3

                    ' Default here is 3. A glass with an unmatched answer is skipped, and the next
                    ' glass is tried.
                    For Each oGlass As AWindow In CommonConstants.FindSubUnits(SourcePanel, "Glass")
                        Dim sTopRail As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlass, "Unit", "Specify Top Rail", True)
                        Select Case sTopRail
                            Case "Standard Top Rail (3" & """" & ")"
                                TopRail = 3
                                Exit For
                            Case "5" & """"
                                TopRail = 5
                                Exit For
                            Case "Custom Top Rail"
                                Dim oQuestionGroup As WeltaRia.QuestionGroup = oGlass.QuestionGroups("Unit")
                                If oQuestionGroup IsNot Nothing Then
                                    Dim oQuestion As WeltaRia.Question = oQuestionGroup.Questions("Custom Top Rail")
                                    If oQuestion IsNot Nothing Then
                                        ' A custom value is used only when the question is visible
                                        ' and positive; otherwise the default stays and the loop
                                        ' still ends.
                                        If oQuestion.Visible AndAlso oQuestion.CurrentFloatValue > 0 Then
                                            TopRail = oQuestion.CurrentFloatValue
                                        End If
                                    End If
                                End If
                                Exit For
                        End Select
                    Next
                Else
                    ' Default for every other series; the "3"" answer maps to 2.828125, not 3.
                    TopRail = 4.53125

                    For Each oGlass As AWindow In CommonConstants.FindSubUnits(SourcePanel, "Glass")
                        Dim sTopRail As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oGlass, "Unit", "Specify Top Rail", True)
                        ' On corner sections an unanswered glass is treated as the "3"" option, so
                        ' it yields 2.828125 instead of skipping to the next glass.
                        If sTopRail = "" And bCorner Then sTopRail = "3" & """"
                        Select Case sTopRail
                            Case "3" & """"
                                TopRail = 2.828125
                                Exit For
                            Case "Standard Top Rail (4 9/16" & """" & ")"
                                TopRail = 4.53125
                                Exit For
                            Case "6" & """"
                                TopRail = 6
                                Exit For
                            Case "Custom Top Rail"
                                Dim oQuestionGroup As WeltaRia.QuestionGroup = oGlass.QuestionGroups("Unit")
                                If oQuestionGroup IsNot Nothing Then
                                    Dim oQuestion As WeltaRia.Question = oQuestionGroup.Questions("Custom Top Rail")
                                    If oQuestion IsNot Nothing Then
                                        If oQuestion.Visible AndAlso oQuestion.CurrentFloatValue > 0 Then
                                            TopRail = oQuestion.CurrentFloatValue
                                        End If
                                    End If
                                End If
                                Exit For
                        End Select
                    Next
                End If
        End Select

        Return TopRail
    End Function


End Class
