' Adjusts the parametric drawing data for a window after the inherited script has filled it in, so
' that the drawing shows the right operation code and operating arrows for each product.
' GetOperationParameters lets the base class populate drawingInfo, then one product-type branch
' rewrites the "Operation" parameter and adds or removes named arrow parameters, mostly driven by
' the backend answers to questions in the "Unit" group such as "Hinging". Sash kits then also
' receive negative frame offset parameters, whatever branch ran. ValidForDrawing narrows the base
' eligibility test by excluding sub-units. FlipDoubleHungGlass reorders the two lites of a hung
' sash kit so the bottom or top glass comes first.
Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing


    ''' <summary>
    ''' Component parts of other components leave with drawingInfo untouched. For every other window
    ''' the base call runs first, then at most one branch of the ProductType If/ElseIf chain
    ''' applies, then the sash kit offset block runs independently of which branch matched.
    ''' </summary>
    Public Overrides Sub GetOperationParameters(ByVal window As ParadigmPlus.AWindow, ByRef drawingInfo As DrawingInformation)

        'Other Components
        If CSSharedFunctions.CC_IsComponentPartsOtherComponent(window) Then Exit Sub
        ' Must stay ahead of the branches, because they overwrite the "Operation" parameter and
        ' remove "Left", "Right" and "Center Operation" parameters that they expect the base call
        ' to have placed in drawingInfo.
        MyBase.GetOperationParameters(window, drawingInfo)

        ' Both casement product types share this mapping. The nested checks mean that a missing
        ' "Unit" group, "Hinging" question or "Operation" parameter leaves the base values as they
        ' are.
        If window.ProductType = ProductTypes.SectionECasement Or window.ProductType = ProductTypes.SectionECasement2 Then
            'remove operation from the parameter
            Dim oQG As QuestionGroup = window.QuestionGroups.Item("Unit")
            If Not oQG Is Nothing Then
                If Not oQG.Questions.Item("Hinging") Is Nothing Then
                    If Not drawingInfo.Parameters.Item("Operation") Is Nothing Then
                        ' There is no Case Else, so any hinging answer other than L, R or V keeps
                        ' whatever operation the base call set.
                        Select Case oQG.Questions.Item("Hinging").CurrentAnswerBackendName
                            Case "L"
                                drawingInfo.Parameters.Item("Operation").StringValue = "Left"
                            Case "R"
                                drawingInfo.Parameters.Item("Operation").StringValue = "Right"
                            Case "V"
                                drawingInfo.Parameters.Item("Operation").StringValue = "Awning"
                        End Select
                    End If
                End If
            End If

        ElseIf window.ProductType = ProductTypes.SectionAwning2 Then
            ' Only a "V" hinging answer changes anything here, turning the operation into
            ' "Hopper"; every other answer keeps the base value.
            Dim oQG As QuestionGroup = window.QuestionGroups.Item("Unit")
            If Not oQG Is Nothing Then
                If Not oQG.Questions.Item("Hinging") Is Nothing Then
                    If Not drawingInfo.Parameters.Item("Operation") Is Nothing Then
                        Select Case oQG.Questions.Item("Hinging").CurrentAnswerBackendName
                            Case "V"
                                drawingInfo.Parameters.Item("Operation").StringValue = "Hopper"
                        End Select
                    End If
                End If
            End If

        ElseIf window.ProductType = ProductTypes.SectionSliderSAAS Then
            'Remove any drawings for Both Sash Stationary units
            Dim oQG As QuestionGroup = window.QuestionGroups.Item("Unit")
            If Not oQG Is Nothing Then
                If Not oQG.Questions.Item("Hinging") Is Nothing Then
                    If Not drawingInfo.Parameters.Item("Operation") Is Nothing Then
                        ' For the "SS" answer, both side arrow parameters are removed so that no
                        ' operating arrows are drawn. The "Operation" parameter is left unchanged,
                        ' although it must exist for this code to be reached.
                        Select Case oQG.Questions.Item("Hinging").CurrentAnswerBackendName
                            Case "SS"
                                If Not drawingInfo.Parameters.Item("Left Operation") Is Nothing Then
                                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Left Operation"))
                                End If
                                If Not drawingInfo.Parameters.Item("Right Operation") Is Nothing Then
                                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Right Operation"))
                                End If
                        End Select
                    End If
                End If
            End If

        ElseIf window.ProductType = ProductTypes.SectionOOB Then
            Dim oQG As QuestionGroup = window.QuestionGroups.Item("Unit")
            If Not oQG Is Nothing Then
                If Not oQG.Questions.Item("Hinging") Is Nothing Then
                    If Not drawingInfo.Parameters.Item("Operation") Is Nothing Then
                        ' The mapping here is mirrored: an "L" answer gives a right-hand operation
                        ' and an "R" answer a left-hand one. For example, "TNL" or "SMTNL" yield
                        ' "Right Tilt" just as "TL" does, and "IR" yields "Left". Unlisted answers
                        ' keep the base value.
                        Select Case oQG.Questions.Item("Hinging").CurrentAnswerBackendName
                            Case "TL"
                                drawingInfo.Parameters.Item("Operation").StringValue = "Right Tilt"
                            Case "TR"
                                drawingInfo.Parameters.Item("Operation").StringValue = "Left Tilt"
                            Case "TNL", "SMTNL"
                                drawingInfo.Parameters.Item("Operation").StringValue = "Right Tilt"
                            Case "TNR", "SMTNR"
                                drawingInfo.Parameters.Item("Operation").StringValue = "Left Tilt"
                            Case "IL"
                                drawingInfo.Parameters.Item("Operation").StringValue = "Right"
                            Case "IR"
                                drawingInfo.Parameters.Item("Operation").StringValue = "Left"
                            Case "VH"
                                drawingInfo.Parameters.Item("Operation").StringValue = "Hopper"
                        End Select
                    End If
                End If
            End If

        ElseIf window.ProductType = ProductTypes.SashKitDoubleHung Then
            'Update for DoubleHung Sash Kit
            drawingInfo.Operation = "Double Hung" 'change to fullname VALUE not backendValue

            'TFS#3081 ultimately the "problem" here was the drawing route DOES NOT require the addition of the parameter, but rather just changing the Operation property of the DrawingInformation.  We
            'should perhaps attempt to verify that this updating of the DrawingInfo is having the desired result.
            drawingInfo.Parameters.Add(New ParametricParameter("Up Operation", "Arrow"))
            ' Both arrows are added unconditionally, without checking whether parameters with
            ' these names already exist, so the double hung drawing shows an arrow on each sash.
            drawingInfo.Parameters.Add(New ParametricParameter("Down Operation", "Arrow"))

            ' Only the two sash kit double hung window types get the "DoubleHung" parameter value.
            ' Other window types keep the base parameter value, even though drawingInfo.Operation
            ' was already set to "Double Hung" above.
            If drawingInfo.Parameters.Item("Operation") IsNot Nothing Then
                'Do we need to get the Actual Value of the 'sub-unit Both Sash Stationary Question ? If so we will have to use the Teutonic method, GetQuestionSubUnit().
                'Assuming its 'no' for now then just modify the drawing information ..
                Select Case window.WindowType
                    Case WindowTypes.SashKitDoubleHung, WindowTypes.SashKitDoubleHungProject
                        drawingInfo.Parameters.Item("Operation").StringValue = "DoubleHung"
                End Select
            End If

        ElseIf window.ProductType = ProductTypes.SashKitSingleHung Then

            'Get the Both Sash Stationary Backend Value:
            Dim strBSOValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Both Sash Stationary")

            'If BSO is 'yes' then remove the Up Operation to avoid the drawings..
            If strBSOValue = "Yes" Then
                ' Reached only when the backend value is exactly "Yes". It removes the "Up
                ' Operation" parameter that the base call is expected to have added and leaves
                ' drawingInfo.Operation at its base value.
                drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Up Operation"))
            Else
                'Change the drawing name to full name "Single Hung" OR ELSE one unit will not be changed and appear as 'Fixed'
                'So we will add the Up Operation parameter..
                'Add DoubleHung drawing with arrow in up direction

                drawingInfo.Operation = "Single Hung" 'change to fullname value "Single Hung" not backendvalue was "SingleHung"
                ' Unlike the double hung branch, only the up arrow is added, so the shared
                ' "DoubleHung" drawing shows a single moving sash.
                drawingInfo.Parameters.Add(New ParametricParameter("Up Operation", "Arrow"))

                If drawingInfo.Parameters.Item("Operation") IsNot Nothing Then
                    drawingInfo.Parameters.Item("Operation").StringValue = "DoubleHung"
                End If
            End If

        ElseIf window.ProductType = ProductTypes.SectionRoundedHead Then
            ' Both answers are read up front because the XO/OX choice below depends on either of
            ' them.
            Dim questionCurrentAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Reverse Operation")
            Dim questionCurrentAnswer2 As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Hinging")

            ' Or evaluates both tests. "No" for reverse operation or "AF" hinging gives XO with a
            ' right-pointing left arrow. Any other combination, including empty answers, gives OX;
            ' for example, "Yes" with "FA" produces OX with a left-pointing right arrow.
            If questionCurrentAnswer = "No" Or questionCurrentAnswer2 = "AF" Then
                ' Unlike the earlier branches, this one does not check that the "Operation"
                ' parameter exists before writing to it.
                drawingInfo.Parameters.Item("Operation").StringValue = "XO"
                drawingInfo.Parameters.Add(New ParametricParameter("Left Operation", "Right Arrow"))
            Else
                drawingInfo.Parameters.Item("Operation").StringValue = "OX"
                drawingInfo.Parameters.Add(New ParametricParameter("Right Operation", "Left Arrow"))
            End If

        ElseIf window.ProductType = ProductTypes.SectionArchedHead Then
            'Only fixed option exists for this product type
            drawingInfo.Parameters.Item("Operation").StringValue = "XX"
            ' This product type is drawn as XX with both side arrows pointing inward and no
            ' question is consulted.
            drawingInfo.Parameters.Add(New ParametricParameter("Left Operation", "Right Arrow"))
            drawingInfo.Parameters.Add(New ParametricParameter("Right Operation", "Left Arrow"))

        ElseIf window.ProductType = ProductTypes.ArchedCasement Then
            ' The centre arrow is removed and the outer arrows are added pointing inward. Because
            ' the parameter names differ, the interleaving of Add and Remove does not change the
            ' result.
            drawingInfo.Parameters.Item("Operation").StringValue = "XOX"
            drawingInfo.Parameters.Add(New ParametricParameter("Left Operation", "Right Arrow"))
            drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Center Operation"))
            drawingInfo.Parameters.Add(New ParametricParameter("Right Operation", "Left Arrow"))

        ElseIf window.ProductType = ProductTypes.ArchedCasement2 Then             'Set the operation for arched casement
            Dim questionCurrentAnswer As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Hinging")
            ' "SAAS" gives XOOX with the two centre arrows pointing outward, so "Center Left" gets
            ' a left arrow. Any other answer gives OXXO with the outer arrows pointing inward.
            If questionCurrentAnswer = "SAAS" Then
                drawingInfo.Parameters.Item("Operation").StringValue = "XOOX"
                drawingInfo.Parameters.Add(New ParametricParameter("Center Left Operation", "Left Arrow"))
                drawingInfo.Parameters.Add(New ParametricParameter("Center Right Operation", "Right Arrow"))
            Else
                drawingInfo.Parameters.Item("Operation").StringValue = "OXXO"
                drawingInfo.Parameters.Add(New ParametricParameter("Left Operation", "Right Arrow"))
                drawingInfo.Parameters.Add(New ParametricParameter("Right Operation", "Left Arrow"))
            End If

        ElseIf window.ProductType = ProductTypes.Section4Lite Then
            ' Uses the same XOOX layout and outward-pointing centre arrows as the "SAAS" case of
            ' ArchedCasement2, without reading any question.
            drawingInfo.Parameters.Item("Operation").StringValue = "XOOX"
            drawingInfo.Parameters.Add(New ParametricParameter("Center Left Operation", "Left Arrow"))
            drawingInfo.Parameters.Add(New ParametricParameter("Center Right Operation", "Right Arrow"))

        ElseIf window.ProductType = ProductTypes.SectionCasement Then
            ' The hinging answer is read once and used by both the Teutonic tilt-slide path and
            ' the standard path.
            Dim qCurAns As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Hinging")

            Dim bIsTiltSlide As Boolean = CSSharedFunctions.CC_IsTiltSlideDoor(window)
            ' String.Contains is a case-sensitive ordinal match, so the series name must contain
            ' "Teutonic" with exactly this casing.
            Dim bIsTeutonic As Boolean = window.SeriesName.Contains("Teutonic")
            ' The Teutonic tilt-slide mapping is the reverse of the standard one: "FA" gives OX
            ' here but XO in the standard path, and "AF" gives XO here but OX there. Anything that
            ' is neither, including "V" or an empty answer, is drawn as XX with both side arrows
            ' removed.
            If bIsTeutonic And bIsTiltSlide Then
                If qCurAns = "FA" Then
                    drawingInfo.Parameters.Item("Operation").StringValue = "OX"
                    drawingInfo.Parameters.Add(New ParametricParameter("Left Operation", "Right Arrow"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Right Operation"))
                ElseIf qCurAns = "AF" Then
                    drawingInfo.Parameters.Item("Operation").StringValue = "XO"
                    drawingInfo.Parameters.Add(New ParametricParameter("Right Operation", "Left Arrow"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Left Operation"))
                Else 'V
                    drawingInfo.Parameters.Item("Operation").StringValue = "XX"
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Left Operation"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Right Operation"))
                End If
            Else 'Standard casement
                ' Worked example: "AF" sets OX, adds a right-pointing arrow on the left and
                ' removes the right arrow, so only one side shows operation.
                If qCurAns = "AF" Then
                    drawingInfo.Parameters.Item("Operation").StringValue = "OX"
                    drawingInfo.Parameters.Add(New ParametricParameter("Left Operation", "Right Arrow"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Right Operation"))
                ElseIf qCurAns = "FA" Then
                    drawingInfo.Parameters.Item("Operation").StringValue = "XO"
                    drawingInfo.Parameters.Add(New ParametricParameter("Right Operation", "Left Arrow"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Left Operation"))
                Else
                    ' Covers every answer other than "AF" and "FA", so an unanswered question also
                    ' produces a fixed XX drawing.
                    drawingInfo.Parameters.Item("Operation").StringValue = "XX"
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Left Operation"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Right Operation"))
                End If
            End If

        ElseIf window.ProductType = ProductTypes.SectionSlider Then
            ' Both paths below key off this answer, and the same answer code can map to different
            ' drawings in each path.
            Dim qCurAns As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(window, "Unit", "Hinging")

            'Drawing handles both Standard and Teutonic cases, using the answer to the Hinging Question
            Dim bIsTiltSlide As Boolean = CSSharedFunctions.CC_IsTiltSlideDoor(window)
            Dim bIsTeutonic As Boolean = window.SeriesName.Contains("Teutonic")
            ' Only four answers are handled in the Teutonic tilt-slide path, and any other answer
            ' keeps the base parameters. Note the reversals against the standard path: "FAFL" gets
            ' a right centre arrow here but a left one there, and "FFAL" gives OXX here but XXO
            ' there, with "AFFR" the opposite.
            If bIsTeutonic And bIsTiltSlide Then
                If qCurAns = "FAFL" Then
                    drawingInfo.Parameters.Item("Operation").StringValue = "XOX"
                    drawingInfo.Parameters.Add(New ParametricParameter("Center Operation", "Right Arrow"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Left Operation"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Right Operation"))
                ElseIf qCurAns = "FAFR" Then
                    drawingInfo.Parameters.Item("Operation").StringValue = "XOX"
                    drawingInfo.Parameters.Add(New ParametricParameter("Center Operation", "Left Arrow"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Left Operation"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Right Operation"))
                ElseIf qCurAns = "FFAL" Then
                    drawingInfo.Parameters.Item("Operation").StringValue = "OXX"
                    drawingInfo.Parameters.Add(New ParametricParameter("Left Operation", "Right Arrow"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Center Operation"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Right Operation"))
                ElseIf qCurAns = "AFFR" Then
                    drawingInfo.Parameters.Item("Operation").StringValue = "XXO"
                    drawingInfo.Parameters.Add(New ParametricParameter("Right Operation", "Left Arrow"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Center Operation"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Left Operation"))
                End If
            Else
                If qCurAns = "AFS" Then
                    drawingInfo.Parameters.Item("Operation").StringValue = "OXX"
                    drawingInfo.Parameters.Add(New ParametricParameter("Left Operation", "Right Arrow"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Center Operation"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Right Operation"))
                ElseIf qCurAns = "FAS" Then
                    drawingInfo.Parameters.Item("Operation").StringValue = "XOX"
                    drawingInfo.Parameters.Add(New ParametricParameter("Center Operation", "Left Arrow"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Left Operation"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Right Operation"))
                ElseIf qCurAns = "SAF" Then
                    drawingInfo.Parameters.Item("Operation").StringValue = "XOX"
                    drawingInfo.Parameters.Add(New ParametricParameter("Center Operation", "Right Arrow"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Left Operation"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Right Operation"))
                ElseIf qCurAns = "AFA" Then
                    ' "AFA" is the only slider case with two operable panels, so both outer arrows
                    ' are added pointing inward and only the centre arrow is removed.
                    drawingInfo.Parameters.Item("Operation").StringValue = "OXO"
                    drawingInfo.Parameters.Add(New ParametricParameter("Left Operation", "Right Arrow"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Center Operation"))
                    drawingInfo.Parameters.Add(New ParametricParameter("Right Operation", "Left Arrow"))
                ElseIf qCurAns = "SFA" Then
                    drawingInfo.Parameters.Item("Operation").StringValue = "XXO"
                    drawingInfo.Parameters.Add(New ParametricParameter("Right Operation", "Left Arrow"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Center Operation"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Left Operation"))
                ElseIf qCurAns = "FAFR" Then
                    drawingInfo.Parameters.Item("Operation").StringValue = "XOX"
                    drawingInfo.Parameters.Add(New ParametricParameter("Center Operation", "Right Arrow"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Left Operation"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Right Operation"))
                ElseIf qCurAns = "FAFL" Then
                    drawingInfo.Parameters.Item("Operation").StringValue = "XOX"
                    drawingInfo.Parameters.Add(New ParametricParameter("Center Operation", "Left Arrow"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Left Operation"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Right Operation"))
                ElseIf qCurAns = "AFFR" Then
                    drawingInfo.Parameters.Item("Operation").StringValue = "OXX"
                    drawingInfo.Parameters.Add(New ParametricParameter("Left Operation", "Right Arrow"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Center Operation"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Right Operation"))
                ElseIf qCurAns = "FFAL" Then
                    drawingInfo.Parameters.Item("Operation").StringValue = "XXO"
                    drawingInfo.Parameters.Add(New ParametricParameter("Right Operation", "Left Arrow"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Center Operation"))
                    drawingInfo.Parameters.Remove(drawingInfo.Parameters.Item("Left Operation"))
                End If

            End If
            '---------------------------------------------------------------------------------------------------------
        End If

        ' Runs for any sash kit, after whichever branch above applied. Each offset is half the
        ' value returned by the custom library and is stored as a negative number; for example, a
        ' height offset value of 2 gives -1 for both sill and head.
        If CSSharedFunctions.CC_IsSashKit(window) Then
            ' The library is queried separately for each offset, so the height and width keys are
            ' each evaluated twice.
            Dim nOffsetY As Single = CommonConstants.CallCustomValueLibrary("ReturnSashKitBS2SOHeightOffset", window.ParentCommon, window) / 2
            Dim nOffsetLeft As Single = CommonConstants.CallCustomValueLibrary("ReturnSashKitBS2SOWidthOffset", window.ParentCommon, window) / 2
            Dim nOffsetRight As Single = CommonConstants.CallCustomValueLibrary("ReturnSashKitBS2SOWidthOffset", window.ParentCommon, window) / 2
            Dim nOffsetHead As Single = CommonConstants.CallCustomValueLibrary("ReturnSashKitBS2SOHeightOffset", window.ParentCommon, window) / 2
            drawingInfo.Parameters.Add(New ParametricParameter("OS Frame Sill Offset", -nOffsetY))
            ' For this window type a single side offset replaces the separate left and right
            ' offsets. Because both halves come from the same width value W, it equals -W/2; for
            ' example, W = 3 gives -1.5.
            If window.WindowType = WindowTypes.SectionVinyard Then
                drawingInfo.Parameters.Add(New ParametricParameter("OS Frame Side Offset", -(nOffsetLeft + nOffsetRight) / 2))
            Else
                drawingInfo.Parameters.Add(New ParametricParameter("OS Frame Left Side Offset", -nOffsetLeft))
                drawingInfo.Parameters.Add(New ParametricParameter("OS Frame Right Side Offset", -nOffsetRight))
            End If
            drawingInfo.Parameters.Add(New ParametricParameter("OS Frame Head Offset", -nOffsetHead))
        End If

    End Sub

    ''' <summary>
    ''' The base class decides eligibility first, and sub-units are then always excluded regardless
    ''' of that result.
    ''' </summary>
    Public Overrides Function ValidForDrawing(ByVal window As ParadigmPlus.AWindow) As Boolean

        Dim b As Boolean = MyBase.ValidForDrawing(window)

        If window.IsSubUnit Then
            b = False
        End If

        Return b

    End Function

    ''' <summary>
    ''' Acts only when there are exactly two glass items on a double or single hung sash kit. In
    ''' every other case the glass order is left alone.
    ''' </summary>
    Private Sub FlipDoubleHungGlass(ByVal oW As ParadigmPlus.Window, ByVal bBottomFirst As Boolean)
        'Swap the order of the glass..
        If oW.glass.Count = 2 AndAlso (oW.ProductType = ProductTypes.SashKitDoubleHung Or _
            oW.ProductType = ProductTypes.SashKitSingleHung) Then
            Dim oBottomGlass As ParadigmPlus.Glass
            Dim oTopGlass As ParadigmPlus.Glass
            ' Item 0 is treated as the top lite when its vertical midpoint lies beyond the far
            ' edge of item 1. For example, StartY 30 and Height 20 give a midpoint of 40, which
            ' exceeds 0 + 25 for item 1, so item 0 is the top; any overlap falls through to item 0
            ' being the bottom.
            If oW.glass.Item(0).StartY + (oW.glass.Item(0).Height / 2) > oW.glass.Item(1).StartY + oW.glass.Item(1).Height Then
                oTopGlass = oW.glass.Item(0)
                oBottomGlass = oW.glass.Item(1)
            Else
                oBottomGlass = oW.glass.Item(0)
                oTopGlass = oW.glass.Item(1)
            End If

            ' Both lites are removed before being re-added, so the collection ends up holding
            ' exactly these two in the requested order.
            oW.glass.Remove(oTopGlass)
            oW.glass.Remove(oBottomGlass)

            If bBottomFirst Then
                oW.glass.Add(oBottomGlass)
                oW.glass.Add(oTopGlass)
            Else
                oW.glass.Add(oTopGlass)
                oW.glass.Add(oBottomGlass)
            End If

            ' The grille pattern is given the window's glass collection, so that it sees the new
            ' order.
            If Not oW.Grillepattern Is Nothing Then oW.Grillepattern.glass = oW.glass
        End If
    End Sub

End Class
