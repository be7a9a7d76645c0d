' Decides whether a window belongs to the sub unit picked out by its parent common's designation
' window, and draws text labels onto window layers for panel, sash and custom grille pattern
' designations. DrawSubUnitDesignation_IsSubUnitIncluded finds the designation window, reads its
' unit type from the "Unit" question group and matches the source window against the designation
' list by identity, by root window, or by position words in VisualIndicator. The two drawing
' routines share one technique: each label is a DrawDimensionLine whose start and end points
' coincide and whose lines are hidden, so only the text appears, added through a LayerContainer to
' the owning window's oPC.
Imports ZALDETIA.Controls.RenderControl.Primes
Imports System.Drawing
Imports WeltaRia

Partial Public Class WindowDrawing
    Inherits WeltaRia.PKLibrary.GeneratedScript_Drawing

#Region "FUNCTIONS"

#Region "Sub Unit Designation FUNCTIONS"


    ''' <summary>
    ''' Returns True when SourceWindow counts as part of the designated sub unit. Returns False when
    ''' there is no source window, no ParentCommon, no designation window or no list, or when
    ''' nothing in the list matches. The first match found returns at once, so list order decides
    ''' nothing beyond which test fires first.
    ''' </summary>
    Public Function DrawSubUnitDesignation_IsSubUnitIncluded(ByVal SourceWindow As Window) As Boolean
        If SourceWindow Is Nothing Then Return False
        If SourceWindow.ParentCommon Is Nothing Then Return False

        Dim pdwWindow As Window
        ' The designation window comes from the parent common, not from SourceWindow. Every later
        ' question lookup reads from this window.
        pdwWindow = DrawSubUnitDesignation_GetWindow(SourceWindow.ParentCommon)
        If pdwWindow IsNot Nothing Then
            Dim strUnitType As String = ""
            Dim strComponentPartType As String = ""

            Dim pwlSubUnits As WindowList
            Dim bIsPDLKit As Boolean
            Dim bIsDoor As Boolean
            ' Both flags describe the designation window, not SourceWindow. They are read once
            ' here because they are the same for every pass of the loop below.
            bIsPDLKit = CC_IsComponentPartsPDLKit(pdwWindow)
            bIsDoor = CC_IsDoor(pdwWindow)

            ' Field service items keep their type in the "Replacement Item" and "Replacement
            ' Component Part Type" questions. Other items use "Unit Type" and "Component Part
            ' Type".
            If CC_IsFieldService(pdwWindow) Then
                'FS Logic
                strUnitType = GetQuestionCurrentBackEndValue(pdwWindow, "Unit", "Replacement Item")
                strComponentPartType = GetQuestionCurrentBackEndValue(pdwWindow, "Unit", "Replacement Component Part Type")
            Else
                strUnitType = GetQuestionCurrentBackEndValue(pdwWindow, "Unit", "Unit Type")
                strComponentPartType = GetQuestionCurrentBackEndValue(pdwWindow, "Unit", "Component Part Type")
            End If

            ' A spring screen conversion kit is renamed so it follows the same "Component Part
            ' Kit" rules as other kits below.
            If strUnitType = "Spring Screen Conversion Kit" Then
                strUnitType = "Component Part Kit"
            End If

            pwlSubUnits = DrawSubUnitDesignation_GetList(pdwWindow)
            If pwlSubUnits IsNot Nothing Then
                For Each pwSubUnit As Window In pwlSubUnits
                    ' strUnitType does not change inside the loop, so each pass takes the same
                    ' case; only pwSubUnit varies.
                    Select Case strUnitType
                        ' Complete Unit walks SourceWindow up through ParentWindow to its top-most
                        ' window. The source is included when that root is one of the listed sub
                        ' units, so any child of a listed unit counts.
                        Case "Complete Unit"
                            Dim pwRoot As Window = SourceWindow
                            Do While (pwRoot.ParentWindow IsNot Nothing)
                                pwRoot = pwRoot.ParentWindow
                            Loop

                            If pwSubUnit Is pwRoot Then
                                Return True
                            End If
                        Case "Screen Only", "Combination Only"
                            ' A listed sash or fixed sub unit stands for the whole designated
                            ' window. The source must then be the root above pdwWindow. Any other
                            ' listed sub unit must be the source itself.
                            If pwSubUnit.SubUnitType = SubUnitTypes.SubUnit_Sash Or pwSubUnit.SubUnitType = SubUnitTypes.SubUnit_Fixed Then
                                Dim pwRoot As Window = pdwWindow
                                Do While (pwRoot.ParentWindow IsNot Nothing)
                                    pwRoot = pwRoot.ParentWindow
                                Loop

                                If SourceWindow Is pwRoot Then
                                    Return True
                                End If
                            Else
                                If SourceWindow Is pwSubUnit Then
                                    Return True
                                End If
                            End If
                        Case Else
                            ' A direct identity match counts unless the type is exactly "Component
                            ' Part Kit". Kit types fall through to the root and PDL checks below.
                            If SourceWindow Is pwSubUnit And strUnitType <> "Component Part Kit" Then
                                Return True
                            End If
                            ' A sash source next to a listed fixed sub unit is included only if it
                            ' is one of that fixed unit's "Glass" sub units. Continue For then
                            ' skips the remaining type tests for this sub unit even when no glass
                            ' matched.
                            If pwSubUnit.SubUnitType = SubUnitTypes.SubUnit_Fixed And SourceWindow.SubUnitType = SubUnitTypes.SubUnit_Sash Then
                                For Each pwGlass As Window In FindSubUnits(pwSubUnit, "Glass")
                                    If SourceWindow Is pwGlass Then
                                        Return True
                                    End If
                                Next
                                Continue For
                            End If
                            ' Sash Only behaves like the sash/fixed branch of Screen Only. A
                            ' listed sash or fixed sub unit admits only the root of the
                            ' designation window.
                            If strUnitType = "Sash Only" Then
                                If pwSubUnit.SubUnitType = SubUnitTypes.SubUnit_Sash Or pwSubUnit.SubUnitType = SubUnitTypes.SubUnit_Fixed Then
                                    Dim pwRoot As Window = pdwWindow
                                    Do While (pwRoot.ParentWindow IsNot Nothing)
                                        pwRoot = pwRoot.ParentWindow
                                    Loop

                                    If SourceWindow Is pwRoot Then
                                        Return True
                                    End If
                                End If
                            ElseIf strUnitType.Contains("Component Part Kit") And strComponentPartType <> "PDL Kit" Then
                                Dim pwRoot As Window = pdwWindow
                                Do While (pwRoot.ParentWindow IsNot Nothing)
                                    pwRoot = pwRoot.ParentWindow
                                Loop

                                If SourceWindow Is pwRoot Then
                                    Return True
                                End If
                            ElseIf bIsPDLKit Then
                                ' The designation window's VisualIndicator is the text matched
                                ' against the source's indicator for non-door PDL kits.
                                Dim strSearchText As String = pdwWindow.VisualIndicator
                                Dim strSubUnitContaining As String
                                Dim strForWhichUnit As String = GetQuestionCurrentBackEndValue(pdwWindow, "Unit", "For Which Unit")
                                Dim strWindowLocation As String = CStr(pdwWindow.WindowLocation)
                                Dim objSourceVisualIndicator As Object = SourceWindow.VisualIndicator

                                Dim strSubUnitLocation As String = pdwWindow.SubUnitName

                                Dim strPDLCPPType As String = GetQuestionCurrentBackEndValue(pdwWindow, "Unit", "Component Part Sub Unit")

                                Dim bIsFoldingDoor As Boolean = CC_IsFoldingDoorOrWindow(pdwWindow)
                                Dim bIsSlidingDoor As Boolean = CC_IsSlidingDoor(pdwWindow)
                                Dim bIsExteriorDoor As Boolean = CC_IsExteriorDoor(pdwWindow)


                                ' When the first read is empty, the question is read again with a
                                ' fourth argument of False.
                                If strForWhichUnit = "" Then
                                    strForWhichUnit = GetQuestionCurrentBackEndValue(pdwWindow, "Unit", "For Which Unit", False)
                                End If
                                strSubUnitContaining = strSearchText


                                ' For a PDL kit that is not a door, inclusion is a substring test.
                                ' For example, a source indicator containing the designation
                                ' window's whole indicator text returns True; otherwise the next
                                ' sub unit is tried.
                                If bIsDoor = False Then
                                    If objSourceVisualIndicator.Contains(strSearchText) Then
                                        Return True
                                    Else
                                        Continue For
                                    End If
                                End If

                                ' Sliding doors pick the panel from the "Number of Panels Wide"
                                ' layout question. The count stays 0 when the windowset or
                                ' question is missing, and then no branch below matches.
                                If bIsSlidingDoor Then
                                    Dim intNumOfPanelsWide As Single
                                    intNumOfPanelsWide = 0
                                    If Not pdwWindow.ParentWindowset Is Nothing Then
                                        If Not pdwWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                                            intNumOfPanelsWide = pdwWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                                        End If
                                    End If

                                    ' With one panel there is nothing to tell apart, so any source
                                    ' is included.
                                    If intNumOfPanelsWide = 1 Then
                                        Return True
                                    ElseIf intNumOfPanelsWide = 2 Then
                                        ' Panel number or position word picks the side, and the
                                        ' side must equal the "Component Part Sub Unit" answer.
                                        ' The left test comes first, so an indicator holding both
                                        ' words is judged as left.
                                        If SourceWindow.VisualIndicator.Contains("Panel 1") Or objSourceVisualIndicator.contains("Left") Then
                                            If strPDLCPPType = "Left" Then
                                                Return True
                                            Else
                                                Continue For
                                            End If
                                        ElseIf SourceWindow.VisualIndicator.Contains("Panel 2") Or objSourceVisualIndicator.contains("Right") Then
                                            If strPDLCPPType = "Right" Then
                                                Return True
                                            End If
                                        End If
                                    ElseIf intNumOfPanelsWide = 3 Then
                                        ' Three panels match ", Left", ", Center" and ", Right"
                                        ' with a leading comma, in that order. Each side is
                                        ' compared with the answer of the same name.
                                        If SourceWindow.VisualIndicator.Contains("Panel 1") Or objSourceVisualIndicator.Contains(", Left") Then
                                            If strPDLCPPType = "Left" Then
                                                Return True
                                            Else
                                                Continue For
                                            End If
                                        ElseIf SourceWindow.VisualIndicator.Contains("Panel 2") Or SourceWindow.VisualIndicator.Contains(", Center") Then
                                            If strPDLCPPType = "Center" Then
                                                Return True
                                            Else
                                                Continue For
                                            End If
                                        ElseIf SourceWindow.VisualIndicator.Contains("Panel 3") Or SourceWindow.VisualIndicator.Contains(", Right") Then
                                            If strPDLCPPType = "Right" Then
                                                Return True
                                            End If
                                        End If
                                    ElseIf intNumOfPanelsWide = 4 Then
                                        ' ", Left" also occurs inside ", Left Center", so the Left
                                        ' Center text is excluded here. For example, "Unit, Left
                                        ' Center" skips this test and is caught by the Panel 2
                                        ' branch.
                                        If SourceWindow.VisualIndicator.Contains("Panel 1") Or (objSourceVisualIndicator.Contains(", Left") And Not objSourceVisualIndicator.contains("Left Center")) Then
                                            If strPDLCPPType = "Left" Then
                                                Return True
                                            Else
                                                Continue For
                                            End If
                                        ElseIf SourceWindow.VisualIndicator.Contains("Panel 2") Or SourceWindow.VisualIndicator.Contains(", Left Center") Then
                                            If strPDLCPPType = "Left Center" Then
                                                Return True
                                            Else
                                                Continue For
                                            End If
                                        ElseIf SourceWindow.VisualIndicator.Contains("Panel 3") Or SourceWindow.VisualIndicator.Contains(", Right Center") Then
                                            If strPDLCPPType = "Right Center" Then
                                                Return True
                                            Else
                                                Continue For
                                            End If
                                        ElseIf SourceWindow.VisualIndicator.Contains("Panel 4") Or (objSourceVisualIndicator.Contains(", Right") And Not objSourceVisualIndicator.contains("Right Center")) Then
                                            If strPDLCPPType = "Right" Then
                                                Return True
                                            Else
                                                Continue For
                                            End If
                                        End If
                                    End If
                                Else
                                    ' Non-sliding doors that are neither folding nor exterior
                                    ' match on position words alone. The Center forms are tested
                                    ' before their plain Left or Right forms, and plain forms are
                                    ' also guarded against them.
                                    If bIsFoldingDoor = False And bIsExteriorDoor = False Then
                                        If objSourceVisualIndicator.contains("Left Center") And strPDLCPPType = "Left Center" Then
                                            Return True
                                        ElseIf objSourceVisualIndicator.contains("Left") And Not objSourceVisualIndicator.contains("Left Center") And strPDLCPPType = "Left" Then
                                            Return True
                                        ElseIf objSourceVisualIndicator.contains("Right Center") And strPDLCPPType = "Right Center" Then
                                            Return True
                                        ElseIf objSourceVisualIndicator.contains("Right") And Not objSourceVisualIndicator.contains("Right Center") And strPDLCPPType = "Right" Then
                                            Return True
                                        Else
                                            Continue For
                                        End If

                                    Else
                                        ' Folding and exterior doors require the source to be the
                                        ' listed sub unit itself. Both arms return the same
                                        ' result.
                                        If bIsFoldingDoor And SourceWindow Is pwSubUnit Then
                                            Return True

                                        ElseIf SourceWindow Is pwSubUnit Then
                                            Return True
                                        End If
                                    End If
                                End If
                            End If
                    End Select

                Next
            End If
        End If

        ' Reached when no sub unit in the list matched, or when any guard above found nothing.
        Return False

    End Function

#End Region

#End Region

#Region "SUBROUTINES"

#Region "Sub Unit Designation SUBROUTINES"
    ''' <summary>
    ''' Labels panels "P1".."Pn" on folding, multi-slide and exterior door units, and sashes
    ''' "S1".."Sn" on transoms. Item categories without a standard layout are skipped before any
    ''' drawing.
    ''' </summary>
    Private Sub DrawPanelSashDesignation(ByVal SourceCommon As VSACommon)
        If SourceCommon Is Nothing Then
            Exit Sub
        End If
        ' Only the first window decides whether the common is skipped. Later windows are not
        ' checked against the excluded categories.
        If SourceCommon.Windows(0) Is Nothing Then
            Exit Sub
        Else
            If CC_IsOtherMilenixItem(SourceCommon.Windows(0)) Or _
                CC_IsOtherMilenixPart(SourceCommon.Windows(0)) Or _
                CC_IsSpecialOrderItem(SourceCommon.Windows(0)) Or _
                CC_IsCustomUnit(SourceCommon.Windows(0)) Or _
                CC_IsOtherShape(SourceCommon.Windows(0)) Or _
                CC_IsLinealBulkParts(SourceCommon.Windows(0)) Or _
                CC_IsComponentPartsOtherComponent(SourceCommon.Windows(0)) Or _
                CC_IsTestItem(SourceCommon.Windows(0)) Or _
                CC_IsStandAloneComponentParts(SourceCommon.Windows(0)) Then
                Exit Sub
            End If
        End If

        Dim pwSubUnit As AWindow
        Dim lngNumberOfPanelsWide As Integer
        Dim pwlPanels As WindowList
        Dim strDesignationName As String
        Dim strPanelDesignationName As String
        Dim lngCounter As Integer
        Dim pLC As LayerContainer

        Dim pdlDimLine As DrawDimensionLine
        Dim lngPosition As Integer
        Dim lngPanelLoop As Integer
        Dim pwlSashes As WindowList
        Dim lngSashCount As Integer
        Dim pSubWindow As AWindow
        Dim strSashDesignationName As String

        ' Each window in the common is handled on its own. Its labels go only into that window's
        ' own layers.
        For Each pwSubUnit In SourceCommon.Windows
            'check to see if the sub unit has folding or sliding panels
            If CC_IsFoldingDoorOrWindow(pwSubUnit) Or CC_IsMultiSlide(pwSubUnit) Or CC_IsExteriorDoor(pwSubUnit) Then
                lngNumberOfPanelsWide = 0
                If pwSubUnit.ParentWindowset Is Nothing = False Then
                    If pwSubUnit.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing = False Then
                        ' The float answer is narrowed to Integer by implicit conversion, which
                        ' rounds to the nearest whole number.
                        lngNumberOfPanelsWide = pwSubUnit.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                    End If
                End If

                ' The hinging answer is only used in the no-fixed-panel branch, where "AFA"
                ' changes placement. The fixed-panel loop overwrites it with "P" numbers.
                strDesignationName = GetQuestionCurrentBackEndValue(pwSubUnit, "Unit", "Hinging")

                'check for fixed panels
                pwlPanels = pwSubUnit.SubUnits.GetByType(SubUnitTypes.SubUnit_Fixed)
                ' Fixed panels are numbered in the order GetByType returns them. Each gets its own
                ' layer and label, and its "Panel Designation" question is set to that number when
                ' the question exists.
                If pwlPanels.Count > 0 Then
                    lngCounter = 0
                    For Each pwPanel As AWindow In pwlPanels
                        lngCounter = lngCounter + 1

                        strDesignationName = "P" & lngCounter
                        pLC = New LayerContainer("Panel Number")

                        'For now we draw center.  May address this later to draw to the left of the lines if appropriate
                        pdlDimLine = New DrawDimensionLine(pwPanel.StartX + pwPanel.Width / 2, pwPanel.StartY + 2, pwPanel.StartX + pwPanel.Width / 2, pwPanel.StartY + 2, 0, strDesignationName, 12, Color.Blue, "Arial", 0, DimensionOrientation.vertical)
                        pdlDimLine.ShowLines = False
                        pLC.AddPrime(pdlDimLine)

                        pwPanel.oPC.AddLayer(pLC)

                        'just in case
                        If pwPanel.QuestionGroups("Unit") Is Nothing = False Then
                            If pwPanel.QuestionGroups("Unit").Questions("Panel Designation") Is Nothing = False Then
                                pwPanel.QuestionGroups("Unit").Questions("Panel Designation").CurrentStringValue = strDesignationName
                            End If
                        End If

                    Next
                ElseIf lngNumberOfPanelsWide > 0 Then  'if we made it here and there are no fixed panels then we will check for panel designations to draw manually.
                    ' Without fixed panels, all labels share one container, which is added to the
                    ' sub unit once after the loop.
                    pLC = New LayerContainer("Panel Number")
                    For lngPosition = 1 To lngNumberOfPanelsWide

                        strPanelDesignationName = "P" & lngPosition

                        pdlDimLine = New DrawDimensionLine
                        ' For "AFA", positions 1 and 3 are placed on a quarter grid, with position
                        ' 3 mapped to the fourth quarter. Other positions use the even split
                        ' below.
                        If strDesignationName = "AFA" And (lngPosition = 1 Or lngPosition = 3) Then
                            'we will handle the AFA designation differently
                            lngPanelLoop = lngPosition
                            If lngPosition = 3 Then
                                lngPanelLoop = 4
                            End If

                            ' x = StartX + W/8 + W/4*(loop-1). For W = 120, position 1 gives
                            ' StartX + 15 and position 3 gives StartX + 15 + 90 = StartX + 105,
                            ' the centres of the outer quarters.
                            pdlDimLine = New DrawDimensionLine(pwSubUnit.StartX + (pwSubUnit.Width / 8) + (pwSubUnit.Width / 4 * (lngPanelLoop - 1)), pwSubUnit.StartY + 2, pwSubUnit.StartX + (pwSubUnit.Width / 8) + (pwSubUnit.Width / 4 * (lngPanelLoop - 1)), pwSubUnit.StartY + 2, 0, strPanelDesignationName, 12, Color.Blue, "Arial", 0, DimensionOrientation.vertical)

                        Else
                            ' x = StartX + W/(2N) + W/N*(p-1), the centre of panel p among N equal
                            ' panels. For W = 120, N = 3, p = 2: 20 + 40 = StartX + 60.
                            pdlDimLine = New DrawDimensionLine(pwSubUnit.StartX + (pwSubUnit.Width / (lngNumberOfPanelsWide * 2)) + (pwSubUnit.Width / lngNumberOfPanelsWide * (lngPosition - 1)), pwSubUnit.StartY + 2, pwSubUnit.StartX + (pwSubUnit.Width / (2 * lngNumberOfPanelsWide)) + (pwSubUnit.Width / lngNumberOfPanelsWide * (lngPosition - 1)), pwSubUnit.StartY + 2, 0, strPanelDesignationName, 12, Color.Blue, "Arial", 0, DimensionOrientation.vertical)
                        End If


                        pdlDimLine.ShowLines = False

                        pLC.AddPrime(pdlDimLine)
                    Next 'loop for panel count

                    pwSubUnit.oPC.AddLayer(pLC)
                End If

            ElseIf CC_IsSwingingDoorTransom(pwSubUnit) Or CC_IsSlidingDoorTransom(pwSubUnit) Then
                'temporary fix for now, part of prod 4455
                If Not pwSubUnit.ProductType.ToString.ToLower.Contains("stileandraildoor") Then
                    'check to see if the sliding transom has sliding sections
                    pwlSashes = pwSubUnit.SubUnits.GetByType(SubUnitTypes.SubUnit_Sash)

                    ' Sash labels are drawn only when there are at least two sashes, since a
                    ' single sash needs no number.
                    If pwlSashes.Count > 1 Then
                        pLC = New LayerContainer("Sash Number")

                        lngSashCount = 0
                        For Each pSubWindow In pwlSashes
                            lngSashCount = lngSashCount + 1

                            strSashDesignationName = "S" & lngSashCount

                            ' Sash labels sit at each sash's horizontal centre, offset -1 from
                            ' StartY. Panel labels use +2 instead.
                            pdlDimLine = New DrawDimensionLine(pSubWindow.StartX + pSubWindow.Width / 2, pSubWindow.StartY - 1, pSubWindow.StartX + pSubWindow.Width / 2, pSubWindow.StartY - 1, 0, strSashDesignationName, 12, Color.Blue, "Arial", 0, DimensionOrientation.vertical)

                            pdlDimLine.ShowLines = False
                            pLC.AddPrime(pdlDimLine)
                        Next

                        pwSubUnit.oPC.AddLayer(pLC)
                    End If
                End If
            End If


        Next

    End Sub

    ''' <summary>
    ''' Puts a "SPECIAL PATTERN" label on each glass whose grille division type is "Custom". This
    ''' applies only within windows whose grille pattern GPI is 20.
    ''' </summary>
    Private Sub DrawSpecialPatternDesignation(ByVal SourceCommon As VSACommon)
        If SourceCommon Is Nothing Then
            Exit Sub
        End If
        If SourceCommon.Windows(0) Is Nothing Then
            Exit Sub
        Else
            If CC_IsOtherMilenixItem(SourceCommon.Windows(0)) Or _
                CC_IsOtherMilenixPart(SourceCommon.Windows(0)) Or _
                CC_IsSpecialOrderItem(SourceCommon.Windows(0)) Or _
                CC_IsCustomUnit(SourceCommon.Windows(0)) Or _
                CC_IsOtherShape(SourceCommon.Windows(0)) Or _
                CC_IsLinealBulkParts(SourceCommon.Windows(0)) Or _
                CC_IsComponentPartsOtherComponent(SourceCommon.Windows(0)) Or _
                CC_IsTestItem(SourceCommon.Windows(0)) Or _
                CC_IsStandAloneComponentParts(SourceCommon.Windows(0)) = True And (CC_IsStandAloneComponentPartsGlass(SourceCommon.Windows(0)) = False And _
                                                                                    CC_IsStandAloneComponentPartsScreen(SourceCommon.Windows(0)) = False And _
                                                                                    CC_IsStandAloneComponentPartsPanelInsert(SourceCommon.Windows(0)) = False) Then
                Exit Sub
            End If
        End If

        Dim pwSubUnit As AWindow
        Dim pwGlass As AWindow
        Dim lngGlassCount As Integer

        Dim strGrillePattern As String

        Dim pdlDimLine As DrawDimensionLine
        Dim pLC As LayerContainer

        lngGlassCount = 0

        For Each pwSubUnit In SourceCommon.Windows
            'get the grille pattern
            If pwSubUnit.Grilleapp IsNot Nothing AndAlso pwSubUnit.Grillepattern IsNot Nothing Then
                If pwSubUnit.Grillepattern.GPI = 20 Then
                    'we have a special pattern
                    'need to count all of the glass
                    For Each pwGlass In FindSubUnits(pwSubUnit, "Glass")
                        lngGlassCount = lngGlassCount + 1
                        ' Only the first glass entry's questions are read. Glass windows with an
                        ' empty glass collection get no label.
                        If pwGlass.glass.Count > 0 Then
                            strGrillePattern = ""
                            'Added check for grille Division for SKS_044321
                            If Not pwGlass.glass(0).Questions("Grille Division Type") Is Nothing AndAlso pwGlass.glass(0).Questions("Grille Division Type").Visible AndAlso Not pwGlass.glass(0).Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                                strGrillePattern = pwGlass.glass(0).Questions("Grille Division Type").CurrentAnswer.BackendName
                            End If
                            If strGrillePattern = "Custom" Then
                                pLC = New LayerContainer("Special Pattern Label")

                                ' The two-line text is placed at the glass's horizontal centre, a
                                ' third of its height from StartY, in size 8. The other labels in
                                ' this file use size 12.
                                pdlDimLine = New DrawDimensionLine(pwGlass.StartX + (pwGlass.Width / 2), pwGlass.StartY + (pwGlass.Height / 3), pwGlass.StartX + (pwGlass.Width / 2), pwGlass.StartY + (pwGlass.Height / 3), 0, " SPECIAL" & ControlChars.CrLf & "PATTERN", 8, Color.Blue, "Arial", 0, DimensionOrientation.vertical)
                                pdlDimLine.ShowLines = False
                                pLC.AddPrime(pdlDimLine)

                                ' Each qualifying glass gets its own container, so the label is
                                ' drawn with that glass and not with the parent sub unit.
                                pwGlass.oPC.AddLayer(pLC)

                            End If
                        End If
                    Next
                End If
            End If
        Next

    End Sub

#End Region

#End Region

End Class
