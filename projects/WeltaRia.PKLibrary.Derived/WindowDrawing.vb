' Hooks into the window drawing life cycle. Each before-draw hook either hands lift-and-slide
' windows that are not interior doors to a library class function, or calls FlipDoubleHungGlass
' with True and then runs the base drawing. The after-draw hooks run the base step first and then
' call FlipDoubleHungGlass with False. The main before-draw hook also carries glass question
' answers and grille data across a redraw for sliding-door and stile-and-rail products. It does
' this with a per-window property bag flag that one pass sets and a later pass reads and removes.
' Every before hook ends by adding tempered labels to glass sub-units.
Imports System.Drawing.Drawing2D
Imports System.Math
Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.Common
Imports ZALDETIA.DataAccessInterface
Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing

    ''' <summary>
    ''' Adds tempered labels to each "Glass" sub-unit found by FindSubUnits, but only when the
    ''' window is not an "other shape" window.
    ''' </summary>
    Private Sub AddTemperedLabelsToSubUnits(ByVal window As AWindow)
        If Not CSSharedFunctions.CC_IsOtherShape(CType(window, Window)) Then
            ' Need to add tempered labels for all sub units also
            For Each subWindow As AWindow In CommonConstants.FindSubUnits(window, "Glass")
                ' Sub-units whose width or height is zero or negative get no label.
                If subWindow.Width > 0 AndAlso _
                    subWindow.Height > 0 Then
                    AddTemperedLabels(subWindow)
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' The order matters: the sync flag is set or read first, the glass and grilles are captured,
    ''' the drawing runs, and then answers and grilles are put back onto the glass the drawing left
    ''' behind.
    ''' </summary>
    Public Overrides Sub BeforeWindowDrawMe(ByVal window As AWindow)
        Dim bLiftAndSlide As Boolean = CSSharedFunctions.CC_IsFoldingDoorOrWindow(CType(window, Window))
        Dim bMultiSlide As Boolean = CSSharedFunctions.CC_IsMultiSlide(CType(window, Window))
        Dim bSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(CType(window, Window))
        Dim bAreGlassFlipped As Boolean = False
        Dim bRunSlidingDoorToStileAndRailDoorWorkflow As Boolean = CSSharedFunctions.CC_RunSlidingDoorToStileAndRailDoorWorkflows(CType(window, Window))
        Dim dictGrillesOnGlass As Dictionary(Of Integer, GrilleDataList)

        'TFS 1021 - Copy glass information only in case of sliding doors.
        Dim listOriginalGlass As GlassList = New GlassList()


        Dim seriesName As String = window.SeriesName


        dictGrillesOnGlass = New Dictionary(Of Integer, GrilleDataList)

        Dim iGlassIndex As Integer
        Dim updatedGlass As Glass
        Dim origQuestion As Question
        Dim updQuestion As Question
        Dim updatedGlass_OnLiftSlide As Glass


        Dim existingWindowOrWindowGroup As AWindowset
        Dim parentWindowGroup As AWindowGroup
        Dim parentIsLoadingConfiguration As Boolean
        parentIsLoadingConfiguration = False
        ' parentIsLoadingConfiguration stays False when the window has no parent windowset or the
        ' windowset has no parent group, so grille capture and restore are skipped.
        existingWindowOrWindowGroup = window.ParentWindowset
        parentWindowGroup = Nothing
        Dim glassCount As Integer = 0

        If (Not existingWindowOrWindowGroup Is Nothing) Then
            parentWindowGroup = existingWindowOrWindowGroup.ParentWindowGroup
            If (Not parentWindowGroup Is Nothing) Then
                parentIsLoadingConfiguration = parentWindowGroup.LoadingConfiguration
            End If
        End If

        'TFS # 1021 'TFS # 5338
        'TFS 1269 - Code for glass answer sync.
        If ((bLiftAndSlide Or bMultiSlide) AndAlso window.ProductType = ProductTypes.LiftAndSlide) Or (bRunSlidingDoorToStileAndRailDoorWorkflow And Not window.ProductType.ToString().Contains(ProductTypes.StileandRailDoor.ToString())) Then
            ' The key contains the window ID, so each window has its own flag. It is only added
            ' when absent, so repeated passes leave a single entry.
            If Not window.PropertyBag Is Nothing Then
                Dim key As String = window.ID.ToString() + "BeforeWindowDrawMe Glass Q&A Sync Required"
                If Not window.PropertyBag.Contains(key) Then
                    Dim val As Boolean = True
                    window.PropertyBag.Add(key, val)
                End If
            End If
        End If

        'TFS 1269 - Code for glass answer sync.
        If (bLiftAndSlide Or bMultiSlide Or bSlidingDoor) AndAlso window.ProductType.ToString().Contains(ProductTypes.StileandRailDoor.ToString()) Then
            ' This is the consuming side of the flag. For example, a window is drawn as
            ' LiftAndSlide and sets the flag, then is drawn as a stile-and-rail product and reads
            ' it here. The flag is removed whether or not it was True, so one flag triggers at
            ' most one answer sync.
            If Not window.PropertyBag Is Nothing Then
                Dim key As String = window.ID.ToString() + "BeforeWindowDrawMe Glass Q&A Sync Required"
                If window.PropertyBag.Contains(key) Then
                    Dim val As Object = window.PropertyBag(key)

                    If val = True Then
                        bAreGlassFlipped = True
                        ' The current glass entries are held in listOriginalGlass before the base
                        ' drawing runs, so their question answers can be copied onto the glass
                        ' that exists afterwards.
                        listOriginalGlass.AddRange(window.glass)
                    End If

                    window.PropertyBag.Remove(key)
                End If
            End If
        End If

        'TFS 1393/1406:Code for copying grilles to sub-units.
        If parentIsLoadingConfiguration AndAlso window.SubUnitType = WeltaRia.SubUnitTypes.None Then
            ' Grilles are captured only for top-level windows (SubUnitType None) while the parent
            ' group is loading a configuration. They are keyed by the glass position index, so a
            ' glass with no grille data leaves a gap in the keys.
            If window.ProductType.ToString().ToLower().Contains("stileandraildoor") Then
                If bRunSlidingDoorToStileAndRailDoorWorkflow Then
                    glassCount = 0
                    'Prepare dictionary of grilles on glass.
                    For Each g As Glass In window.glass
                        If Not g.GrilleData Is Nothing AndAlso g.GrilleData.Count > 0 Then
                            If Not dictGrillesOnGlass.ContainsKey(glassCount) Then
                                dictGrillesOnGlass.Add(glassCount, g.GrilleData)

                            Else
                                dictGrillesOnGlass(glassCount) = g.GrilleData
                            End If
                        End If
                        glassCount = glassCount + 1
                    Next
                End If
            End If
        End If


        ' Lift-and-slide windows that are not interior doors are drawn through the library class
        ' function instead, so neither the double-hung flip nor the base drawing runs for them.
        If window.ProductType = ProductTypes.LiftAndSlide And Not CSSharedFunctions.CC_IsInteriorDoor(window) Then
            'TFS # 1241
            LibraryObject.RunPKLibraryClassFunction(1010, "WindowDimensionFiltering_LiftAndSlide", "DrawElevation", New Object() {window})
        ElseIf Not DrawingOverriden(window) Then
            FlipDoubleHungGlass(window, True)
            MyBase.BeforeWindowDrawMe(window)
        End If

        ' The count check keeps listOriginalGlass indexing in range. With 3 captured and 2 live
        ' glasses, indices 0 and 1 are synced; with 2 captured and 3 live, nothing is synced.
        If bAreGlassFlipped AndAlso listOriginalGlass.Count >= window.glass.Count Then
            'TFS 1021 - If the direction of the window has been changed, the earlier list of glass has to be updated.for the questions and the live glass.
            For iGlassIndex = 0 To window.glass.Count - 1
                updatedGlass = listOriginalGlass(iGlassIndex)
                updatedGlass_OnLiftSlide = window.glass(iGlassIndex)

                ' Each live question is matched to the captured glass at the same index by
                ' BackendName. Live questions with no match keep their values.
                For Each origQuestion In updatedGlass_OnLiftSlide.Questions
                    updQuestion = updatedGlass.Questions(origQuestion.BackendName)
                    If (Not updQuestion Is Nothing) Then
                        Select Case origQuestion.QuestionType
                            Case QuestionTypes.Numeric
                                origQuestion.CurrentFloatValue = updQuestion.CurrentFloatValue
                            Case QuestionTypes.Text
                                origQuestion.CurrentStringValue = updQuestion.CurrentStringValue
                            ' The captured answer is looked up again by BackendName in the live
                            ' question's own Answers, so CurrentAnswer is always an answer object
                            ' of the live question. If no such answer exists, the answer is left
                            ' unchanged.
                            Case QuestionTypes.List, QuestionTypes.Pick
                                If Not updQuestion.CurrentAnswer Is Nothing Then
                                    If Not origQuestion.Answers(updQuestion.CurrentAnswer.BackendName) Is Nothing Then
                                        origQuestion.CurrentAnswer = origQuestion.Answers(updQuestion.CurrentAnswer.BackendName)
                                    End If
                                End If
                            Case Else
                                'Other cases need not be handled.
                        End Select
                        ' AnsweredBy is copied for every matched question, including types that
                        ' the Select skips.
                        origQuestion.AnsweredBy = updQuestion.AnsweredBy
                    End If
                Next 'TFS # 1209
            Next
        End If

        If window.SubUnitType = WeltaRia.SubUnitTypes.None Then
            If window.ProductType.ToString().ToLower().Contains("stileandraildoor") Then
                If bRunSlidingDoorToStileAndRailDoorWorkflow Then
                    ' The restore needs one captured entry per live glass, which only happens when
                    ' every glass had grilles. For example, with 3 glasses of which 2 had grilles,
                    ' the dictionary count is 2, not 3, so nothing is restored.
                    If parentIsLoadingConfiguration AndAlso (dictGrillesOnGlass.Count = window.glass.Count) Then
                        glassCount = 0

                        'Re-assign the grilles from the dictionary back to the glass.
                        For Each g As Glass In window.glass
                            ' Only empty grille lists are refilled, so grilles already produced by
                            ' the redraw are kept.
                            If g.GrilleData.Count = 0 AndAlso dictGrillesOnGlass.ContainsKey(glassCount) Then
                                g.GrilleData.AddRange(dictGrillesOnGlass(glassCount))
                            End If
                            glassCount = glassCount + 1
                        Next
                    End If
                    'TFS # 1408 : Code to make the grille bars to be redrawn in case there is no grille width or color value available.
                    If ((Not window.Grillepattern Is Nothing) AndAlso window.Grillepattern.GPI > 0) AndAlso (window.Grillepattern.GrilleBars.Count = 0) Then
                        ' A pattern with GPI above zero but no bars gets its layout applied again.
                        ' If that produces bars, GrilleBarsOriginal is replaced with them and the
                        ' bars are drawn. If it still produces none, nothing further happens.
                        window.Grillepattern.ApplyLayout()
                        If window.Grillepattern.GrilleBars.Count > 0 Then
                            window.Grillepattern.GrilleBarsOriginal.Clear()
                            window.Grillepattern.GrilleBarsOriginal.AddRange(window.Grillepattern.GrilleBars)
                            window.DrawGrilleBars()
                        End If
                    End If
                End If
            End If
        End If

        ' This runs on every path, including the lift-and-slide library drawing path.
        AddTemperedLabelsToSubUnits(window)
    End Sub

    ''' <summary>
    ''' The indexed variant uses the same lift-and-slide branch but has no answer or grille sync.
    ''' DrawSection is only passed on to the base call.
    ''' </summary>
    Public Overrides Sub BeforeIndexedWindowDrawMe(ByVal SourceWindow As AWindow, ByVal DrawSection As Integer)
        If SourceWindow.ProductType = ProductTypes.LiftAndSlide And Not CSSharedFunctions.CC_IsInteriorDoor(SourceWindow) Then
            'TFS # 1241
            LibraryObject.RunPKLibraryClassFunction(1010, "WindowDimensionFiltering_LiftAndSlide", "DrawElevation", New Object() {SourceWindow})
        ElseIf Not DrawingOverriden(SourceWindow) Then
            FlipDoubleHungGlass(SourceWindow, True)
            MyBase.BeforeIndexedWindowDrawMe(SourceWindow, DrawSection)
        End If

        AddTemperedLabelsToSubUnits(SourceWindow)


    End Sub

    ''' <summary>
    ''' The sectioned variant behaves like the indexed one, but DrawSection is a DrawingSection
    ''' passed to the base sectioned drawing.
    ''' </summary>
    Public Overrides Sub BeforeSectionedWindowDrawMe(ByVal SourceWindow As AWindow, ByVal DrawSection As DrawingSection)
        If SourceWindow.ProductType = ProductTypes.LiftAndSlide And Not CSSharedFunctions.CC_IsInteriorDoor(SourceWindow) Then
            'TFS # 1241
            LibraryObject.RunPKLibraryClassFunction(1010, "WindowDimensionFiltering_LiftAndSlide", "DrawElevation", New Object() {SourceWindow})
        ElseIf Not DrawingOverriden(SourceWindow) Then
            FlipDoubleHungGlass(SourceWindow, True)
            MyBase.BeforeSectionedWindowDrawMe(SourceWindow, DrawSection)
        End If

        AddTemperedLabelsToSubUnits(SourceWindow)

    End Sub

    ''' <summary>
    ''' The base after-draw runs first, then FlipDoubleHungGlass is called with False, matching the
    ''' True call made before drawing, and SetOperationDrawingOrder runs last.
    ''' </summary>
    Public Overrides Sub AfterWindowDrawMe(ByVal window As AWindow)

        MyBase.AfterWindowDrawMe(window)
        FlipDoubleHungGlass(window, False)

        SetOperationDrawingOrder(window)
    End Sub

    ''' <summary>
    ''' Same order as AfterWindowDrawMe, with the index passed on to the base call.
    ''' </summary>
    Public Overrides Sub AfterIndexedWindowDrawMe(ByVal SourceWindow As AWindow, ByVal DrawSection As Integer)

        MyBase.AfterIndexedWindowDrawMe(SourceWindow, DrawSection)
        FlipDoubleHungGlass(SourceWindow, False)

        SetOperationDrawingOrder(SourceWindow)
    End Sub


    ''' <summary>
    ''' Same order as AfterWindowDrawMe, with the drawing section passed on to the base call.
    ''' </summary>
    Public Overrides Sub AfterSectionedWindowDrawMe(ByVal SourceWindow As AWindow, ByVal DrawSection As DrawingSection)

        MyBase.AfterSectionedWindowDrawMe(SourceWindow, DrawSection)
        FlipDoubleHungGlass(SourceWindow, False)

        SetOperationDrawingOrder(SourceWindow)
    End Sub

    Private Sub SetOperationDrawingOrder(ByVal oWindow As Window)

    End Sub
End Class
