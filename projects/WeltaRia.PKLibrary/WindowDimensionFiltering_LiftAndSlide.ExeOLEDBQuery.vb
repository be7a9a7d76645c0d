' Shared helpers for a lift-and-slide door, where the panels are the sub-units of type 3 under a
' parent window. They run data queries, keep key/value property bags, and read and write named
' Dimension values on the parent and its panels. Dimension edits are pushed through
' BeforeWindowDimensionChangeLogic, the window's own DimensionChangeLogic and
' AfterWindowDimensionChangeLogic, in that order. Door state such as custom width, pocket count,
' panel count and sticky flags is stored as custom window properties. The CS...Count and CSIs...
' readers read those properties back, and some fall back to recomputing the value.
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.WindowClass
Imports System.Data.OleDb

Partial Public Class WindowDimensionFiltering_LiftAndSlide
    Inherits VSAPKLibrary

#Region "Database Functions"
    ''' <summary>
    ''' Opens a connection, fills DS from Query and returns True only when the first table has at
    ''' least one row. An OleDbException is caught and gives False; any other exception reaches the
    ''' caller. The Using block disposes the connection even when Fill throws.
    ''' </summary>
    Private Function ExeOLEDBQuery(ByVal Query As String, ByVal DBConnStr As String, ByVal DS As DataSet) As Boolean
        Dim ReturnValue As Boolean = False
        Dim Temp As String
        Try
            Using oledbConn As New OleDbConnection(DBConnStr)
            oledbConn.Open()
            If Not DS Is Nothing Then
                DS.Clear()
            End If
            Dim DBDataAdapter As New OleDbDataAdapter(Query, oledbConn)
            DBDataAdapter.Fill(DS)
            If DS.Tables(0).Rows.Count > 0 Then ReturnValue = True
            oledbConn.Close()
            End Using
        Catch ex As OleDbException
            Temp = ex.Message
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' SQL Server twin of ExeOLEDBQuery with the same result rule. Only SqlException is swallowed
    ''' into False.
    ''' </summary>
    Private Function ExeSQLDBQuery(ByVal Query As String, ByVal DBConnStr As String, ByVal DS As DataSet) As Boolean
        Dim ReturnValue As Boolean = False
        Dim Temp As String
        Try

            Using sqlConn As New SqlClient.SqlConnection(DBConnStr)
            sqlConn.Open()
            If Not DS Is Nothing Then DS.Clear()
            Dim DBDataAdapter As New SqlClient.SqlDataAdapter(Query, sqlConn)
            DBDataAdapter.Fill(DS)
            If DS.Tables(0).Rows.Count > 0 Then ReturnValue = True
            sqlConn.Close()
            End Using
        Catch ex As SqlClient.SqlException
            Temp = ex.Message
        End Try
        Return ReturnValue
    End Function
#End Region

#Region "Property Bag Functions"

    ''' <summary>
    ''' Inserts the pair, or replaces the value if the key is already present, so a key never raises
    ''' a duplicate-key error. A Nothing key is silently ignored.
    ''' </summary>
    Private Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)
        If Not IsNothing(Key) Then
            If APropertyBag.Contains(Key) Then
                APropertyBag.Item(Key) = Value
            Else
                APropertyBag.Add(Key, Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing when the bag or key is Nothing, and also when the key is absent, because
    ''' Hashtable.Item returns Nothing for a missing key.
    ''' </summary>
    Private Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
        Dim ReturnValue As Object = Nothing
        If Not IsNothing(APropertyBag) Then
            If Not IsNothing(FindKey) Then
                ReturnValue = APropertyBag.Item(FindKey)
            End If
        End If
        Return ReturnValue
    End Function

#End Region

#Region "Slab Split Dimensions Functions"
    ''' <summary>
    ''' Applies one named dimension to every panel of ParentWindow, runs the full change-logic chain
    ''' on each panel, resizes the panel from its glass, and then recomputes slab locations once
    ''' after all panels are done.
    ''' </summary>
    Private Sub CSSetSlabDimension(ByVal ParentWindow As AWindow, ByVal DimensionBackendName As String, ByVal value As Single, Optional ByVal SkipStickyWindows As Boolean = False)
        Dim panels As WindowList = ParentWindow.SubUnits.GetByType(3)
        If Not panels Is Nothing AndAlso panels.Count > 0 Then
            Dim panel As AWindow
            Dim bPerformLogic As Boolean
            For Each panel In panels
                ' Determine if performing logic for this panel.  Skip sticky windows
                ' when requested.
                Select Case False
                    ' Select Case False matches when either expression is False. So the panel is
                    ' processed when skipping is off or when the panel's dimension is not sticky;
                    ' sticky panels are left alone only if SkipStickyWindows is True.
                    Case SkipStickyWindows, CSIsDimensionSticky(panel, DimensionBackendName)
                        bPerformLogic = True
                    Case Else
                        bPerformLogic = False
                End Select

                ' Perform logic if required
                If bPerformLogic Then
                    Dim panelDimension As Dimension = panel.Dimensions.Item(DimensionBackendName)

                    If Not panelDimension Is Nothing Then
                        ' The value is written only while bResetGlassSize is set. Otherwise the
                        ' panel's current value is re-run through the change logic unchanged.
                        If bResetGlassSize Then
                            panelDimension.Value = value
                        End If

                        ' The same Dimension is passed as both new and old, which is the case
                        ' CSSetDoorDimensioningProperties records as not user-entered.
                        BeforeWindowDimensionChangeLogic(panelDimension, panelDimension, panel)
                        panel.DimensionChangeLogic(panelDimension, panelDimension)
                        AfterWindowDimensionChangeLogic(panelDimension, panelDimension, panel)

                        ' Runs after the change logic so the slab width is derived from the glass
                        ' size that the logic settled on.
                        SetPanelWidthFromGlassWidth(panel, False)
                    End If
                End If

            Next
            'Now calculate the slab locations (e.g. set section sizes based on first and last panel)
            CSCalculateSlabLocations(ParentWindow)
        End If
    End Sub
#End Region

#Region "Window Slab and Panel Dimension Functions"

    ''' <summary>
    ''' Sums each panel's left and right glass offsets, then subtracts one right-connector overlap
    ''' for every adjacent pair. For example, three panels with offsets of 1 and 1 and an overlap of
    ''' 0.5 give 6 - 1.0 = 5.
    ''' </summary>
    Private Function CSGetTotalPanelDeducts(ByVal SourceWindow As AWindow) As Single
        Dim ReturnValue As Single
        Dim windowArray As WindowList = SourceWindow.SubUnits.GetByType(3)
        Dim LeftDeduct As Single
        Dim RightDeduct As Single
        Dim IntersectDeduct As Single

        If Not windowArray Is Nothing AndAlso windowArray.Count > 0 Then
            Dim iCount As Integer

            For iCount = 0 To windowArray.Count - 1
                LeftDeduct += CSGetPanelLeftSideGlassOffset(windowArray.Item(iCount))
                RightDeduct += CSGetPanelRightSideGlassOffset(windowArray.Item(iCount))
                ' The overlap is taken from the left panel of each pair, so the last panel's right
                ' connector is never subtracted.
                If iCount > 0 Then
                    IntersectDeduct += CSGetRightConnectorOverlap(windowArray.Item(iCount - 1))
                End If
            Next
        End If
        ReturnValue = LeftDeduct + RightDeduct - IntersectDeduct

        Return ReturnValue
    End Function

    ''' <summary>
    ''' When ParentWindow or its SubUnits is Nothing, no Return runs and the function yields the
    ''' Integer default, 0.
    ''' </summary>
    Private Function CSGetPanelCount(ByVal ParentWindow As AWindow) As Integer
        If Not ParentWindow Is Nothing AndAlso Not ParentWindow.SubUnits Is Nothing Then _
        Return ParentWindow.SubUnits.GetByType(3).Count
    End Function

    ''' <summary>
    ''' Returns the panel with the largest "Slab Width", or Nothing if no panel has that dimension.
    ''' </summary>
    Private Function CSGetPanelWithGreatestWidth(ByVal ParentWindow As AWindow) As AWindow
        Dim List As WindowList = ParentWindow.SubUnits.GetByType(3)
        Dim dimName As String = "Slab Width"
        Dim [dim] As Dimension
        Dim largest As Dimension
        Dim window As AWindow
        Dim LargestWindow As AWindow = Nothing
        If Not List Is Nothing AndAlso List.Count > 0 Then
            For Each window In List
                [dim] = window.Dimensions.Item(dimName)
                If Not [dim] Is Nothing Then
                    If LargestWindow Is Nothing Then
                        LargestWindow = window
                    Else
                        largest = LargestWindow.Dimensions.Item(dimName)
                        ' A strict greater-than keeps the earlier panel on ties. Widths of 30, 36
                        ' and 36 select the second panel.
                        If Not largest Is Nothing AndAlso [dim].Value > largest.Value Then _
                        LargestWindow = window
                    End If
                End If
            Next
        End If
        Return LargestWindow
    End Function

    ''' <summary>
    ''' Returns the parent's "Left Pocket Width" or "Right Pocket Width" dimension, or Nothing when
    ''' the window or its Dimensions is Nothing.
    ''' </summary>
    Private Function CSGetPocketWidthDimension(ByVal ParentWindow As AWindow, ByVal Left As Boolean) As Dimension
        ' Left = True  - Pocket is on the Left
        ' Left = False - Pocket is on the Right
        Dim ReturnValue As Dimension
        Dim bLeft As Boolean = True
        ReturnValue = Nothing
        If Not ParentWindow Is Nothing Then
            ' Select Case True takes the first case that holds. Left = False chooses right and
            ' Left = True (bLeft) chooses left, so exactly one branch runs.
            Select Case True
                Case Left = False
                    If Not ParentWindow.Dimensions Is Nothing Then _
                    ReturnValue = ParentWindow.Dimensions.Item("Right Pocket Width")

                Case Left = bLeft
                    If Not ParentWindow.Dimensions Is Nothing Then _
                    ReturnValue = ParentWindow.Dimensions.Item("Left Pocket Width")
            End Select
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Walks ParentWindow links up to the top-level window and returns the argument itself if it
    ''' has no parent. The argument must not be Nothing.
    ''' </summary>
    Private Function CSGetParentWindow(ByVal window As AWindow) As AWindow
        Dim VariableWindow As AWindow = window
        While Not VariableWindow.ParentWindow Is Nothing
            VariableWindow = VariableWindow.ParentWindow
        End While
        Return VariableWindow
    End Function

#End Region

#Region "Sticky Dims"

    ''' <summary>
    ''' Stores the flag as the custom property "&lt;DimensionName&gt;IsSticky" and mirrors it into
    ''' the Glass group's "Sticky Width" question. That question has no dimension name, so every
    ''' dimension name writes the same question.
    ''' </summary>
    Private Sub CSSetStickyDimensionProperty(ByVal SourceWindow As AWindow, ByVal DimensionName As String, ByVal Sticky As Boolean)
        SetCustomWindowProperty(SourceWindow, DimensionName & "IsSticky", Sticky)
        ' set the value in the cabinet
        Dim GlassQuestionGroup As QuestionGroup = SourceWindow.QuestionGroups.Item("Glass")
        If Not GlassQuestionGroup Is Nothing Then
            ' The mirror is skipped quietly when the Glass group or the question is missing.
            Dim StickyWidthQuestion As Question = GlassQuestionGroup.Questions.Item("Sticky Width")
            If Not StickyWidthQuestion Is Nothing Then
                StickyWidthQuestion.CurrentStringValue = Sticky.ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the "&lt;DimensionName&gt;IsSticky" property, where a value CBool cannot convert
    ''' counts as False. Then a non-empty "Sticky Width" answer overrides it, so the question wins
    ''' over the property.
    ''' </summary>
    Private Function CSIsDimensionSticky(ByVal SourceWindow As AWindow, ByVal DimensionName As String) As Boolean
        Dim ReturnValue As Boolean = False
        Dim TempValue As Object = GetCustomWindowProperty(SourceWindow, DimensionName & "IsSticky")
        If Not TempValue Is Nothing Then
            Try
                ReturnValue = CBool(TempValue)
            Catch ex As Exception
            End Try
        End If
        ' override with value from the cabinet (if it's there)
        Dim GlassQuestionGroup As QuestionGroup = SourceWindow.QuestionGroups.Item("Glass")
        If Not GlassQuestionGroup Is Nothing Then
            Dim StickyWidthQuestion As Question = GlassQuestionGroup.Questions.Item("Sticky Width")
            If Not StickyWidthQuestion Is Nothing Then
                ' An empty answer leaves the property-derived result in place.
                If Len(StickyWidthQuestion.CurrentStringValue) > 0 Then
                    ReturnValue = CBool(StickyWidthQuestion.CurrentStringValue)
                End If
            End If
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Counts the windows in List whose named dimension is sticky by the same rules as
    ''' CSIsDimensionSticky. An empty or Nothing list gives 0.
    ''' </summary>
    Private Function CSGetStickyDimensionCount(ByVal List As WindowList, ByVal DimensionName As String) As Integer
        Dim ReturnValue As Integer
        If Not List Is Nothing AndAlso List.Count > 0 Then
            Dim window As AWindow
            For Each window In List
                If CSIsDimensionSticky(window, DimensionName) Then _
                ReturnValue += 1
            Next
        End If
        Return ReturnValue
    End Function
#End Region

#Region " Set Door Dimensioning Properties Logic "

    ''' <summary>
    ''' Refreshes the door's derived custom properties on window. For a panel, the dimensions and
    ''' answers are read from its parent, but the properties are always written on window itself.
    ''' </summary>
    Private Sub CSSetDoorDimensioningProperties(ByVal NewDimension As WeltaRia.Dimension, ByVal OldDimension As WeltaRia.Dimension, ByVal window As WeltaRia.awindow)
        Dim tStr As String
        Dim tDim As WeltaRia.Dimension
        Dim tWindow As AWindow
        Dim lngPocketCount As Integer

        ' SubUnitType 3 is a panel, so its frame-level dimensions live on ParentWindow.
        Select Case window.SubUnitType
            Case 3 'Panel
                tWindow = window.ParentWindow
            Case Else
                ' parent or unit
                tWindow = window
        End Select
        '
        'Custom Width property.
        tDim = tWindow.Dimensions.Item("Call Width")
        ' Custom Width is True when the "Call Width" answer is "Custom", and also when the
        ' dimension or its answer is missing. It is False only for a non-Custom answer.
        If Not tDim Is Nothing AndAlso Not tDim.CurrentAnswer Is Nothing Then
            tStr = tDim.CurrentAnswer.BackendName
            If tStr = "Custom" Then
                SetCustomWindowProperty(window, "Custom Width", True)
            Else
                SetCustomWindowProperty(window, "Custom Width", False)
            End If
        Else
            SetCustomWindowProperty(window, "Custom Width", True)
        End If
        '
        'Custom Pocket property
        tDim = tWindow.Dimensions.Item("Custom Pocket Width")
        ' Any answer other than "Yes" or "No" leaves the existing Custom Pocket property
        ' unchanged.
        If Not tDim Is Nothing AndAlso Not tDim.CurrentAnswer Is Nothing Then
            tStr = tDim.CurrentAnswer.BackendName
            If tStr = "Yes" Then
                SetCustomWindowProperty(window, "Custom Pocket", True)
            ElseIf tStr = "No" Then
                SetCustomWindowProperty(window, "Custom Pocket", False)
            End If
        End If
        '
        'Panel Count property.
        SetCustomWindowProperty(window, "Panel Count", CSGetPanelCount(window))

        'Pocket Count Property
        Dim oAnswer As Object
        tStr = CSGetDoorType(tWindow)

        ' Pocket answers map to a count: both sides give 2, any single left or right ISV/OSV
        ' choice gives 1, and no pockets gives 0. An unmatched answer leaves lngPocketCount at its
        ' default of 0.
        oAnswer = GetQuestionCurrentBackEndValue(window, "Unit", "Pocket", True, "")
        Select Case oAnswer
            Case "Pocket on Both Sides"
                lngPocketCount = 2
            Case "Pocket on Left - ISV", "Pocket on Right - ISV", "Pocket on Left - OSV", "Pocket on Right - OSV"
                lngPocketCount = 1
            Case "No Pocket(s)"
                lngPocketCount = 0
        End Select
        SetCustomWindowProperty(window, "Pocket Count", lngPocketCount)


        'User Entered Dimension Property
        'This is done from the cabwindowdimension_change function
        If NewDimension Is OldDimension Then
            ' The same object passed as new and old marks the change as not user-entered. A
            ' different object marks it as user-entered unless _IgnoreUserDimEntry is set, in
            ' which case the property is left as it was.
            SetCustomWindowProperty(window, "User Entered Dimension", False)
        ElseIf _IgnoreUserDimEntry = False Then
            SetCustomWindowProperty(window, "User Entered Dimension", True)
        End If


    End Sub

#Region " Door Dimensioning Function Get Routines "

    ''' <summary>
    ''' Reads the stored "Custom Width" flag. A missing value or one CBool cannot convert gives
    ''' False.
    ''' </summary>
    Private Function CSIsCustomWidth(ByVal window As AWindow) As Boolean
        Dim ReturnValue As Boolean = False
        Dim Temp As Object = GetCustomWindowProperty(window, "Custom Width")
        If Not Temp Is Nothing Then
            Try
                ReturnValue = CBool(Temp)
            Catch ex As Exception
            End Try
        End If
        Return ReturnValue
    End Function

    Private Function CSIsCustomPocket(ByVal window As AWindow) As Boolean
        Dim ReturnValue As Boolean = False
        Dim Temp As Object = GetCustomWindowProperty(window, "Custom Pocket")
        If Not Temp Is Nothing Then
            Try
                ReturnValue = CBool(Temp)
            Catch ex As Exception
            End Try
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Same pattern for "User Entered Dimension", which CSSetDoorDimensioningProperties writes.
    ''' </summary>
    Private Function CSIsUserEnteredDimension(ByVal window As AWindow) As Boolean
        Dim ReturnValue As Boolean = False
        Dim Temp As Object = GetCustomWindowProperty(window, "User Entered Dimension")
        If Not Temp Is Nothing Then
            Try
                ReturnValue = CBool(Temp)
            Catch ex As Exception
            End Try
        End If
        Return ReturnValue
    End Function

    Private Function CSDidUserChangeDoorType(ByVal window As AWindow) As Boolean
        Dim ReturnValue As Boolean = False
        Dim Temp As Object = GetCustomWindowProperty(window, "User Change Door Type")
        If Not Temp Is Nothing Then
            Try
                ReturnValue = CBool(Temp)
            Catch ex As Exception
            End Try
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Uses the cached "Panel Count" when present and otherwise counts type-3 sub-units live. A
    ''' stored value CInt cannot convert gives 0, not a live count.
    ''' </summary>
    Private Function CSPanelCount(ByVal window As AWindow) As Integer
        Dim ReturnValue As Integer
        Dim Temp As Object = GetCustomWindowProperty(window, "Panel Count")
        If Not Temp Is Nothing Then
            Try
                ReturnValue = CInt(Temp)
            Catch ex As Exception
            End Try
        Else
            ReturnValue = CSGetPanelCount(window)
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Uses the cached "Pocket Count". When it is absent, the count is derived from the Unit/Pocket
    ''' answer with the same mapping as CSSetDoorDimensioningProperties, and the result is cached.
    ''' </summary>
    Private Function CSPocketCount(ByVal window As AWindow) As Integer
        Dim ReturnValue As Integer
        Dim Temp As Object = GetCustomWindowProperty(window, "Pocket Count")
        If Not Temp Is Nothing Then
            Try
                ReturnValue = CInt(Temp)
            Catch ex As Exception
            End Try
        Else
            Dim oAnswer As Object
            oAnswer = GetQuestionCurrentBackEndValue(window, "Unit", "Pocket", True, "")
            Select Case oAnswer
                Case "Pocket on Both Sides"
                    ReturnValue = 2
                Case "Pocket on Left - ISV", "Pocket on Right - ISV", "Pocket on Left - OSV", "Pocket on Right - OSV"
                    ReturnValue = 1
                Case "No Pocket(s)"
                    ReturnValue = 0
            End Select
            ' Caching here means later calls return the stored value even if the Pocket answer
            ' changes, until CSSetDoorDimensioningProperties rewrites it.
            SetCustomWindowProperty(window, "Pocket Count", ReturnValue)
        End If
        Return ReturnValue
    End Function

#End Region

#End Region

#Region "Synch Dimension Functions"

    ''' <summary>
    ''' Returns 0, the Single default, when the panel has no "Glass Width" dimension.
    ''' </summary>
    Private Function CSGetPanelGlassWidth(ByVal SourcePanel As AWindow) As Single
        If Not IsNothing(SourcePanel.Dimensions.Item("Glass Width")) Then _
        Return SourcePanel.Dimensions.Item("Glass Width").Value
    End Function

    ''' <summary>
    ''' Revalidates the Unit group's Operation answer, then the Configuration Door Type and Door
    ''' Type answers. It re-tracks each of those two door-type answers against its current value, so
    ''' the window reprocesses the same answers.
    ''' </summary>
    Private Sub UpdateDoorQA(ByVal SourceWindow As AWindow)
        If Not SourceWindow.QuestionGroups Is Nothing AndAlso SourceWindow.QuestionGroups.Count > 0 AndAlso _
            Not SourceWindow.QuestionGroups.Item("Unit") Is Nothing AndAlso _
            Not SourceWindow.QuestionGroups.Item("Unit").Questions Is Nothing Then
            ' force the operation to get error checked
            Dim OpQuestion As Question = SourceWindow.QuestionGroups.Item("Unit").Questions.Item("Operation")
            If Not OpQuestion Is Nothing Then
                OpQuestion.ValidateCurrentAnswer()
            End If
            ' force action and type to hide, so default logic will work properly
            Dim configQuestion As Question = SourceWindow.QuestionGroups.Item("Unit").Questions.Item("Configuration Door Type")
            ' Only questions that already have an answer are revalidated and tracked. A question
            ' without an answer is skipped.
            If Not configQuestion Is Nothing AndAlso Not configQuestion.CurrentAnswer Is Nothing Then
                configQuestion.ValidateCurrentAnswer()
                SourceWindow.TrackQuestionChange(configQuestion, _
                  configQuestion.CurrentAnswer)
            End If
            Dim typeQuestion As Question = SourceWindow.QuestionGroups.Item("Unit").Questions.Item("Door Type")
            If Not typeQuestion Is Nothing AndAlso (Not typeQuestion.CurrentAnswer Is Nothing) Then
                typeQuestion.ValidateCurrentAnswer()
                SourceWindow.TrackQuestionChange(typeQuestion, _
                  typeQuestion.CurrentAnswer)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates slab width and then slab height from the panel's glass dimensions.
    ''' </summary>
    Private Sub SyncGlassSizeToPanelSize(ByVal SourcePanel As AWindow)
        SyncGlassWidthToPanelWidth(SourcePanel)
        SyncGlassHeightToPanelHeight(SourcePanel)
    End Sub

    ''' <summary>
    ''' Sets the panel's "Slab Width" from its glass width via CSGetPanelWidthFromGlassWidth.
    ''' Nothing changes if either dimension is missing.
    ''' </summary>
    Private Sub SyncGlassWidthToPanelWidth(ByVal SourcePanel As AWindow)
        Dim PanelWidthDimension As Dimension = CSGetPanelGlassWidthDimension(SourcePanel)
        Dim d2 As Dimension = SourcePanel.Dimensions.Item("Slab Width")
        If Not PanelWidthDimension Is Nothing AndAlso Not d2 Is Nothing Then
            d2.Value = CSGetPanelWidthFromGlassWidth(SourcePanel, PanelWidthDimension.Value)
        End If
    End Sub

    ''' <summary>
    ''' Sets "Slab Height" from the glass height, with the same missing-dimension rule as the width
    ''' version.
    ''' </summary>
    Private Sub SyncGlassHeightToPanelHeight(ByVal SourcePanel As AWindow)
        Dim PanelHeightDimension As Dimension = CSGetPanelGlassHeightDimension(SourcePanel)
        Dim d2 As Dimension = SourcePanel.Dimensions.Item("Slab Height")
        If Not PanelHeightDimension Is Nothing AndAlso Not d2 Is Nothing Then
            d2.Value = CSGetPanelHeightFromGlassHeight(SourcePanel, PanelHeightDimension.Value)
        End If
    End Sub

    ''' <summary>
    ''' Sets the parent's Frame Height to head offset + sill offset + slab height. For example, 1.5
    ''' + 2 + 80 gives 83.5. No change logic is run on the frame dimension.
    ''' </summary>
    Private Sub SyncPanelHeightToFrameHeight(ByVal SourcePanel As AWindow)
        Dim PanelHeightDimension As Dimension = SourcePanel.Dimensions.Item("Slab Height")
        If Not SourcePanel.ParentWindow Is Nothing AndAlso Not SourcePanel.ParentWindow.Dimensions Is Nothing Then
            Dim tFrameHeigtDimension As Dimension = SourcePanel.ParentWindow.Dimensions.Item("Frame Height")
            If Not tFrameHeigtDimension Is Nothing Then
                tFrameHeigtDimension.Value = CSGetFrameHeadPanelOffset(SourcePanel) + CSGetFrameSillPanelOffset(SourcePanel) + PanelHeightDimension.Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reverse of SyncGlassHeightToPanelHeight: it derives glass height from the current slab
    ''' height.
    ''' </summary>
    Private Sub SyncPanelHeightToGlassHeight(ByVal SourcePanel As AWindow)
        Dim SlabHeightDimension As Dimension = SourcePanel.Dimensions.Item("Slab Height")
        Dim GlassHeightDimension As Dimension = CSGetPanelGlassHeightDimension(SourcePanel)

        If Not SlabHeightDimension Is Nothing AndAlso Not GlassHeightDimension Is Nothing Then
            GlassHeightDimension.Value = CSGetGlassHeightFromPanelHeight(SourcePanel, SlabHeightDimension.Value)
        End If
    End Sub

    ''' <summary>
    ''' Sets Frame Width to left pocket + right pocket + finish opening, counting a pocket only when
    ''' its dimension exists and is visible. For example, 40 + hidden + 72 gives 112. The result is
    ''' then run through the change-logic chain.
    ''' </summary>
    Private Sub SynPanelWidthToFrameWidth(ByVal ParentWindow As AWindow)
        Dim d As Dimension
        Dim LeftPocketWidth As Single
        Dim RightPocketWidth As Single
        Dim FinishOpening As Single
        d = ParentWindow.Dimensions.Item("Left Pocket Width")
        If Not d Is Nothing AndAlso d.Visible Then LeftPocketWidth = d.Value
        d = ParentWindow.Dimensions.Item("Right Pocket Width")
        If Not d Is Nothing AndAlso d.Visible Then RightPocketWidth = d.Value
        d = ParentWindow.Dimensions.Item("Finish Opening")
        If Not d Is Nothing Then FinishOpening = d.Value
        d = ParentWindow.Dimensions.Item("Frame Width")
        If Not d Is Nothing Then
            d.Value = LeftPocketWidth + RightPocketWidth + FinishOpening
            BeforeWindowDimensionChangeLogic(d, d, ParentWindow)
            ParentWindow.DimensionChangeLogic(d, d)
            AfterWindowDimensionChangeLogic(d, d, ParentWindow)
        End If
    End Sub

    ''' <summary>
    ''' Writes Value into "Glass Width" on every sub-unit that has one, not only type-3 panels, and
    ''' runs the change-logic chain on each.
    ''' </summary>
    Private Sub SyncCallWidthToGlassWidth(ByVal ParentWindow As AWindow, ByVal Value As Single)
        Dim GlassDim As Dimension
        Dim window As AWindow
        If Not ParentWindow.SubUnits Is Nothing AndAlso ParentWindow.SubUnits.Count > 0 Then
            For Each window In ParentWindow.SubUnits
                GlassDim = window.Dimensions.Item("Glass Width")
                If Not GlassDim Is Nothing Then
                    GlassDim.Value = Value
                    BeforeWindowDimensionChangeLogic(GlassDim, GlassDim, window)
                    window.DimensionChangeLogic(GlassDim, GlassDim)
                    AfterWindowDimensionChangeLogic(GlassDim, GlassDim, window)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies PanelWidth into "Slab Width" on every sibling panel except SourcePanel. No change
    ''' logic is run for the siblings.
    ''' </summary>
    Private Sub SyncPanelWidths(ByVal SourcePanel As AWindow, ByVal PanelWidth As Single)
        Dim SlabWidthDimension As Dimension
        If Not SourcePanel.ParentWindow Is Nothing AndAlso Not SourcePanel.ParentWindow.SubUnits Is Nothing Then
            Dim Panels As WindowList = SourcePanel.ParentWindow.SubUnits.GetByType(3)
            If Not Panels Is Nothing AndAlso Panels.Count > 0 Then
                Dim Panel As AWindow
                For Each Panel In Panels
                    If Panel IsNot SourcePanel Then
                        SlabWidthDimension = Panel.Dimensions.Item("Slab Width")
                        If Not SlabWidthDimension Is Nothing Then
                            SlabWidthDimension.Value = PanelWidth
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Height counterpart of SyncPanelWidths, writing "Slab Height" on every sibling panel except
    ''' the source.
    ''' </summary>
    Private Sub SyncPanelHeights(ByVal SourcePanel As AWindow, ByVal PanelHeight As Single)
        Dim SlabHeightDimension As Dimension
        If Not SourcePanel.ParentWindow Is Nothing AndAlso Not SourcePanel.ParentWindow.SubUnits Is Nothing Then
            Dim Panels As WindowList = SourcePanel.ParentWindow.SubUnits.GetByType(3)
            If Not Panels Is Nothing AndAlso Panels.Count > 0 Then
                Dim Panel As AWindow
                For Each Panel In Panels
                    If Panel IsNot SourcePanel Then
                        SlabHeightDimension = Panel.Dimensions.Item("Slab Height")
                        If Not SlabHeightDimension Is Nothing Then
                            SlabHeightDimension.Value = PanelHeight
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Forwards to the library's WindowDimensionLogic.BeforeWindowDimensionChangeLogic through
    ''' RunPKLibraryClassFunction, packing the three arguments into an object array.
    ''' </summary>
    Private Sub BeforeWindowDimensionChangeLogic(ByVal newDimension As Paradigmplus.Dimension, ByVal oldDimension As Paradigmplus.Dimension, _
    ByVal oWindow As Paradigmplus.Window)
        LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "BeforeWindowDimensionChangeLogic", _
         New Object() {newDimension, oldDimension, oWindow})
    End Sub

    Private Sub AfterWindowDimensionChangeLogic(ByVal newDimension As Paradigmplus.Dimension, ByVal oldDimension As Paradigmplus.Dimension, _
        ByVal oWindow As Paradigmplus.Window)
        ' Forwards to WindowDimensionLogic.AfterWindowDimensionChangeLogic and is called after the
        ' window's own DimensionChangeLogic in each chain above.
        LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "AfterWindowDimensionChangeLogic", _
         New Object() {newDimension, oldDimension, oWindow})
    End Sub

    ''' <summary>
    ''' Returns the window width minus the left and right corner widths, each subtracted only when
    ''' that side's pocket dimension exists and is visible. For example, 150 - 20 with only a left
    ''' pocket gives 130. With no panels it returns 0.
    ''' </summary>
    Private Function CSGetTotalPanelWidths(ByVal SourceWindow As AWindow) As Single
        Dim windowList As WindowList = SourceWindow.SubUnits.GetByType(3)
        CSGetTotalPanelWidths = 0
        If Not windowList Is Nothing AndAlso windowList.Count > 0 Then
            Dim StartPanelWindow As AWindow = windowList.Item(0)
            Dim EndPanelWindow As AWindow = windowList.Item(windowList.Count - 1)

            CSGetTotalPanelWidths = SourceWindow.Width
            If Not IsNothing(SourceWindow.Dimensions.Item("Left Pocket Width")) Then
                If SourceWindow.Dimensions.Item("Left Pocket Width").Visible = True Then
                    CSGetTotalPanelWidths -= CSGetLeftCornerWidth(SourceWindow, True)
                End If
            End If
            If Not IsNothing(SourceWindow.Dimensions.Item("Right Pocket Width")) Then
                If SourceWindow.Dimensions.Item("Right Pocket Width").Visible = True Then
                    CSGetTotalPanelWidths -= CSGetRightCornerWidth(SourceWindow, True)
                End If
            End If
        End If
    End Function
#End Region

End Class
