''' <summary>
''' Keeps a window group and this group manager in step in both directions, and adds wrapper shapes
''' that can drive or follow the group's size. ResetPropertyBindings links property names to group
''' dimensions or to "other" entries. The SyncTo, SyncFrom and IsSyncRequired overrides each branch
''' on those same names, so the names must match exactly across all of them. RawADPs is rebuilt from
''' the windowset ADPs and then the mull ADPs, and the change check compares in that same order.
''' During recalculation the target wrapper can set the group shape first, then the base sizing
''' runs, then inverse offset shapes are copied back to the wrappers.
''' </summary>
Public Class WindowGroupADPGroupManager
    Inherits AADPGroupManager

    ''' <summary>
    ''' Wrapper shapes keyed by backend name. Only the entry whose key equals TargetWrapperADPKey
    ''' takes part in width, height and size-driving sync, but every entry is drawn and may receive
    ''' inverse offset shapes during recalculation.
    ''' </summary>
    Private oWrapperADPs As Dictionary(Of String, AAdvacnedDrawingParametric)
    ''' <summary>
    ''' A Dictionary of Wrapper ADPs Keyed by Backend Name. Can contain regular answers for multiple frames choices.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property WrapperADPs As Dictionary(Of String, AAdvacnedDrawingParametric)
        Get
            Return oWrapperADPs
        End Get
    End Property

    Private bSizeByWrapper As Boolean
    ''' <summary>
    ''' Flag that state if the group size will be measure by the wrapper ADP.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SizeByWrapper As Boolean
        Get
            Return bSizeByWrapper
        End Get
        Set(value As Boolean)
            ' PropertyChanged is raised only when the value actually changes.
            If bSizeByWrapper <> value Then
                bSizeByWrapper = value
                OnPropertyChanged("SizeByWrapper")
            End If
        End Set
    End Property

    Private oTargetWrapperADPKey As String
    ''' <summary>
    ''' Windowset Key used to identify which Wrapper is measure.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TargetWrapperADPKey As String
        Get
            Return oTargetWrapperADPKey
        End Get
        Set(value As String)
            ' IsNot compares string references, so an equal text held in a different string
            ' instance still counts as a change and raises PropertyChanged.
            If oTargetWrapperADPKey IsNot value Then
                oTargetWrapperADPKey = value
                OnPropertyChanged("TargetWrapperADPKey")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Default Constructor.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New
        ' Starts with no wrappers and with frame-based sizing, so wrapper handling stays inactive
        ' until a matching key is set.
        oWrapperADPs = New Dictionary(Of String, AAdvacnedDrawingParametric)()
        bSizeByWrapper = False
        oTargetWrapperADPKey = String.Empty
    End Sub

    Protected Overrides Sub ResetPropertyBindings()
        MyBase.ResetPropertyBindings()
        ' Only a WindowGroup assignment gets these extra bindings; any other type keeps just the
        ' base bindings.
        Select Case AssignedType
            Case ADPAssignedItemTypes.WindowGroup
                'Manual Bendings.
                Dim oDim As Dimension = AssignedWindowGroup.Dimensions("Manage Sizing")
                If oDim IsNot Nothing Then
                    PropertyToDimension.Add("ManageSizing", oDim)
                End If

                oDim = AssignedWindowGroup.Dimensions("Sizing Method")
                If oDim IsNot Nothing Then
                    PropertyToDimension.Add("SizingMethod", oDim)
                End If

                oDim = AssignedWindowGroup.Dimensions("TipToTip Width")
                If oDim IsNot Nothing Then PropertyToDimension.Add("WrapperWidth", oDim)

                oDim = AssignedWindowGroup.Dimensions("TipToTip Height")
                If oDim IsNot Nothing Then PropertyToDimension.Add("WrapperHeight", oDim)

                oDim = AssignedWindowGroup.Dimensions("TipToTip Measurement Type")
                If oDim IsNot Nothing Then
                    ' The answers of this dimension are matched by backend name against the
                    ' WrapperADPs keys, so the selected answer chooses the wrapper.
                    PropertyToDimension.Add("TargetWrapperADPKey", oDim)
                End If

                ' These entries have no target object; their sync branches read and write the
                ' assigned window group or the manager's own state instead.
                PropertyToOther.Add("SizeByWrapper", Nothing)
                PropertyToOther.Add("RawADPs", Nothing)
                PropertyToOther.Add("SizingManager", Nothing)
                ' SizingMethod is bound twice: to the "Sizing Method" dimension, driven by the
                ' sizing manager's row and column methods, and here to the group's GrowSize flag.
                PropertyToOther.Add("SizingMethod", AssignedWindowGroup.GrowSize)

                PropertyToOther.Add("StartYCalculationsPKManaged", Nothing)

        End Select
    End Sub

    Protected Overrides Sub SyncToAssignedDimension(PropertyName As String, TargetDimension As Dimension)
        MyBase.SyncToAssignedDimension(PropertyName, TargetDimension)
        Select Case PropertyName
            Case "ManageSizing"

                ' ManageSizing maps to the "Yes" or "No" answer; if that answer is absent, the
                ' current answer is left as it was.
                If ManageSizing Then
                    Dim TargetAns As Answer = TargetDimension.Answers("Yes")
                    If TargetAns IsNot Nothing Then

                        TargetDimension.CurrentAnswer = TargetAns

                    End If

                Else

                    Dim TargetAns As Answer = TargetDimension.Answers("No")
                    If TargetAns IsNot Nothing Then

                        TargetDimension.CurrentAnswer = TargetAns

                    End If

                End If

            Case "SizingMethod"
                Dim SetAns As Answer = Nothing
                If SizingManager IsNot Nothing Then
                    ' Equal row and column methods map to a single answer. When they differ, the
                    ' row method picks the answer: for example, row KeepSize with column GrowSize
                    ' gives "Grow Width / Keep Height".
                    If SizingManager.RowSizingMethod = SizingManager.ColumnSizingMethod Then
                        Select Case SizingManager.RowSizingMethod
                            Case ADPGridSizingMethods.KeepSize
                                SetAns = TargetDimension.Answers("Keep Size")
                            Case ADPGridSizingMethods.GrowSize
                                SetAns = TargetDimension.Answers("Grow As Needed")
                        End Select
                    Else
                        Select Case SizingManager.RowSizingMethod
                            Case ADPGridSizingMethods.KeepSize
                                SetAns = TargetDimension.Answers("Grow Width / Keep Height")
                            Case ADPGridSizingMethods.GrowSize
                                SetAns = TargetDimension.Answers("Keep Width / Grow Height")
                        End Select
                    End If
                Else
                    ' With no sizing manager, the dimension defaults to "Grow As Needed".
                    SetAns = TargetDimension.Answers("Grow As Needed")
                End If

                If SetAns IsNot Nothing Then
                    TargetDimension.CurrentAnswer = SetAns
                End If
            Case "TargetWrapperADPKey"
                ' The answer whose backend name equals the current key is selected; an unknown key
                ' leaves the answer unchanged.
                Dim TargetAns As Answer = TargetDimension.Answers(TargetWrapperADPKey)
                If TargetAns IsNot Nothing Then
                    TargetDimension.CurrentAnswer = TargetAns
                End If
            Case "WrapperWidth"
                ' Width is written only when the target wrapper exists, narrowed to Single for the
                ' dimension value.
                If WrapperADPs.ContainsKey(TargetWrapperADPKey) Then
                    TargetDimension.Value = CSng(WrapperADPs(TargetWrapperADPKey).Width)
                End If
            Case "WrapperHeight"
                If WrapperADPs.ContainsKey(TargetWrapperADPKey) Then
                    TargetDimension.Value = CSng(WrapperADPs(TargetWrapperADPKey).Height)
                End If
        End Select
    End Sub

    Protected Overrides Sub SyncToAssignedOther(PropertyName As String, TargetObject As Object)
        MyBase.SyncToAssignedOther(PropertyName, TargetObject)
        Select Case PropertyName

            Case "SizingManager"
                If SizingManager IsNot Nothing Then
                    SizingManager.SyncToAssigned()
                End If
            Case "SizingMethod"
                ' Only KeepSize and GrowSize change GrowSize; any other group sizing method leaves
                ' the flag untouched.
                Select Case SizingMethod
                    Case ADPGroupSizingMethods.KeepSize
                        AssignedWindowGroup.GrowSize = False
                    Case ADPGroupSizingMethods.GrowSize
                        AssignedWindowGroup.GrowSize = True
                End Select
            Case "StartYCalculationsPKManaged"
                ' Mirrors ManageSizing onto the group's StartYCalculationsPKManaged flag.
                AssignedWindowGroup.StartYCalculationsPKManaged = ManageSizing

        End Select

    End Sub

    Protected Overrides Sub SyncFromAssignedDimension(PropertyName As String, TargetDimension As Dimension)
        MyBase.SyncFromAssignedDimension(PropertyName, TargetDimension)
        Select Case PropertyName
            Case "ManageSizing"
                ' With no current answer nothing changes, and backend names other than "Yes" or
                ' "No" also leave ManageSizing as it is.
                If TargetDimension.CurrentAnswer Is Nothing Then Exit Select
                Select Case TargetDimension.CurrentAnswer.BackendName
                    Case "Yes"
                        ManageSizing = True
                    Case "No"
                        ManageSizing = False
                End Select

            Case "SizingMethod"
                If TargetDimension.CurrentAnswer Is Nothing Then Exit Select
                If SizingManager IsNot Nothing Then
                    ' Exact inverse of the mapping in SyncToAssignedDimension, so writing an
                    ' answer and reading it back gives the same answer. For example, "Keep Width /
                    ' Grow Height" sets row GrowSize and column KeepSize, and those map back to
                    ' the same answer.
                    Select Case TargetDimension.CurrentAnswer.BackendName
                        Case "Keep Size"
                            SizingManager.RowSizingMethod = ADPGridSizingMethods.KeepSize
                            SizingManager.ColumnSizingMethod = ADPGridSizingMethods.KeepSize
                        Case "Grow Width / Keep Height"
                            SizingManager.RowSizingMethod = ADPGridSizingMethods.KeepSize
                            SizingManager.ColumnSizingMethod = ADPGridSizingMethods.GrowSize
                        Case "Keep Width / Grow Height"
                            SizingManager.RowSizingMethod = ADPGridSizingMethods.GrowSize
                            SizingManager.ColumnSizingMethod = ADPGridSizingMethods.KeepSize
                        Case "Grow As Needed"
                            SizingManager.RowSizingMethod = ADPGridSizingMethods.GrowSize
                            SizingManager.ColumnSizingMethod = ADPGridSizingMethods.GrowSize
                    End Select
                End If

            Case "TargetWrapperADPKey"
                If TargetDimension.CurrentAnswer Is Nothing Then Exit Select
                ' An answer with no matching wrapper leaves the previous key in place, which keeps
                ' later width and height lookups pointing at an existing wrapper or at none.
                If WrapperADPs.ContainsKey(TargetDimension.CurrentAnswer.BackendName) Then
                    TargetWrapperADPKey = TargetDimension.CurrentAnswer.BackendName
                End If
            Case "WrapperWidth"
                If WrapperADPs.ContainsKey(TargetWrapperADPKey) Then
                    ' The dimension value becomes the target wrapper's Width, so the tip-to-tip
                    ' size entered on the group resizes the wrapper.
                    WrapperADPs(TargetWrapperADPKey).Width = TargetDimension.Value
                End If

            Case "WrapperHeight"
                If WrapperADPs.ContainsKey(TargetWrapperADPKey) Then
                    WrapperADPs(TargetWrapperADPKey).Height = TargetDimension.Value
                End If
        End Select

    End Sub
    Protected Overrides Sub SyncFromAssignedOther(PropertyName As String, TargetObject As Object)
        MyBase.SyncFromAssignedOther(PropertyName, TargetObject)

        Select Case PropertyName
            Case "SizingManager"
                If SizingManager IsNot Nothing Then
                    SizingManager.SyncFromAssigned()
                End If
            Case "SizingMethod"
            'Nothing.
            Case "RawADPs"
                ' The list is rebuilt in full: windowset ADPs first, then mull ADPs.
                ' IsSyncRequiredForOther relies on this order, and ResetSizingManager runs only
                ' after the list is complete.
                RawADPs.Clear()

                'Sub Windowset ADP(s):
                For Each oADP In GetWindowsetADPs()
                    AddADP(oADP, False)
                Next

                'Mull ADP(s):
                For Each oADP In GetMullADPs()
                    AddADP(oADP, False)
                Next

                ResetSizingManager()
            Case "SizeByWrapper"
                ' SizeByWrapper becomes True for any measurement type other than "Frame Size". A
                ' missing dimension or answer leaves the flag unchanged.
                If AssignedType = ADPAssignedItemTypes.WindowGroup Then
                    Dim oDim As Dimension = AssignedWindowGroup.Dimensions("TipToTip Measurement Type")

                    If oDim IsNot Nothing AndAlso oDim.CurrentAnswer IsNot Nothing Then
                        If oDim.CurrentAnswer.BackendName <> "Frame Size" Then
                            SizeByWrapper = True
                        Else
                            SizeByWrapper = False

                        End If
                    End If
                End If

        End Select

    End Sub


    Protected Overrides Function IsSyncRequiredForDimension(PropertyName As String, TargetDimension As Dimension) As Boolean

        If MyBase.IsSyncRequiredForDimension(PropertyName, TargetDimension) = True Then Return True

        Select Case PropertyName
            Case "ManageSizing"
                If TargetDimension.CurrentAnswer Is Nothing Then Exit Select
                ' Sync is required only when the answer and the flag disagree; any other answer
                ' text never triggers it.
                If TargetDimension.CurrentAnswer.BackendName = "Yes" And ManageSizing = False Then Return True
                If TargetDimension.CurrentAnswer.BackendName = "No" And ManageSizing = True Then Return True

            Case "SizingMethod"
                ' Uses the same answer mapping as SyncToAssignedDimension; any current answer that
                ' differs from the expected one requires a sync.
                If TargetDimension.CurrentAnswer Is Nothing OrElse SizingManager Is Nothing Then Exit Select
                If SizingManager.RowSizingMethod = SizingManager.ColumnSizingMethod Then

                    Select Case SizingManager.RowSizingMethod
                        Case ADPGridSizingMethods.KeepSize
                            If TargetDimension.CurrentAnswer.BackendName <> "Keep Size" Then Return True
                        Case ADPGridSizingMethods.GrowSize
                            If TargetDimension.CurrentAnswer.BackendName <> "Grow As Needed" Then Return True
                    End Select
                Else
                    Select Case SizingManager.RowSizingMethod
                        Case ADPGridSizingMethods.KeepSize
                            If TargetDimension.CurrentAnswer.BackendName <> "Grow Width / Keep Height" Then Return True
                        Case ADPGridSizingMethods.GrowSize
                            If TargetDimension.CurrentAnswer.BackendName <> "Keep Width / Grow Height" Then Return True
                    End Select
                End If

            Case "TargetWrapperADPKey"
                ' An answer with no matching wrapper never requires a sync, which matches
                ' SyncFromAssignedDimension ignoring it.
                If TargetDimension.CurrentAnswer Is Nothing OrElse Not WrapperADPs.ContainsKey(TargetDimension.CurrentAnswer.BackendName) Then Exit Select
                If TargetWrapperADPKey <> TargetDimension.CurrentAnswer.BackendName Then Return True
            Case "WrapperWidth"
                If Not WrapperADPs.ContainsKey(TargetWrapperADPKey) Then Exit Select
                ' Differences up to 0.001 are treated as equal: a width of 36 against a dimension
                ' of 36.0004 needs no sync, but 36.002 does.
                If Math.Abs(WrapperADPs(TargetWrapperADPKey).Width - TargetDimension.Value) > 1 / 1000 Then Return True
            Case "WrapperHeight"
                If Not WrapperADPs.ContainsKey(TargetWrapperADPKey) Then Exit Select
                If Math.Abs(WrapperADPs(TargetWrapperADPKey).Height - TargetDimension.Value) > 1 / 1000 Then Return True
        End Select
        Return False
    End Function

    Protected Overrides Function IsSyncRequiredForOther(PropertyName As String, TargetOther As Object) As Boolean

        If MyBase.IsSyncRequiredForOther(PropertyName, TargetOther) = True Then Return True

        Select Case PropertyName
            Case "SizingManager"
                If SizingManager IsNot Nothing AndAlso SizingManager.IsSyncRequiredForOthers() Then
                    Return True
                End If

            Case "SizingMethod"
                If AssignedWindowGroup.GrowSize Then
                    If SizingMethod <> ADPGroupSizingMethods.GrowSize Then Return True
                Else
                    If SizingMethod <> ADPGroupSizingMethods.KeepSize Then Return True
                End If
            Case "RawADPs"

                'Get the Current ADPs.
                Dim oADPs As List(Of AAdvacnedDrawingParametric) = GetWindowsetADPs()
                Dim oMullADPs As List(Of AAdvacnedDrawingParametric) = GetMullADPs()
                ' A count mismatch is checked first. After that, items are compared by reference
                ' in rebuild order, so any reordering or replaced instance triggers a rebuild.
                If RawADPs.Count <> oMullADPs.Count + oADPs.Count Then Return True

                Dim iADPIndex As Integer = 0
                For I As Integer = 0 To oADPs.Count - 1
                    If RawADPs(iADPIndex) IsNot oADPs(I) Then Return True
                    iADPIndex += 1
                Next

                For I As Integer = 0 To oMullADPs.Count - 1
                    If RawADPs(iADPIndex) IsNot oMullADPs(I) Then Return True
                    iADPIndex += 1
                Next

            Case "StartYCalculationsPKManaged"
                ' StartYCalculationsPKManaged must equal ManageSizing; a mismatch either way
                ' requires a sync.
                If ManageSizing Then
                    If Not AssignedWindowGroup.StartYCalculationsPKManaged Then Return True
                Else
                    If AssignedWindowGroup.StartYCalculationsPKManaged Then Return True
                End If

            Case "SizeByWrapper"
                If AssignedType = ADPAssignedItemTypes.WindowGroup Then
                    Dim oDim As Dimension = AssignedWindowGroup.Dimensions("TipToTip Measurement Type")

                    If oDim IsNot Nothing AndAlso oDim.CurrentAnswer IsNot Nothing Then
                        ' Same rule as the SyncFromAssignedOther branch: the flag should be True
                        ' exactly when the measurement type is not "Frame Size".
                        If SizeByWrapper = False And oDim.CurrentAnswer.BackendName <> "Frame Size" Then Return True
                        If SizeByWrapper = True And oDim.CurrentAnswer.BackendName = "Frame Size" Then Return True
                    End If
                End If

        End Select
        Return False
    End Function

#Region "ADP Processing"

    Private Function GetWindowsetADPs() As List(Of AAdvacnedDrawingParametric)
        ' Windowsets whose ADP is not an AAdvacnedDrawingParametric are skipped; the result
        ' follows WindowSets order.
        Dim lADPs As New List(Of AAdvacnedDrawingParametric)(AssignedWindowGroup.WindowSets.Count)
        For Each vs As AWindowset In AssignedWindowGroup.WindowSets
            Dim oADP As AAdvacnedDrawingParametric = TryCast(vs.ADP, AAdvacnedDrawingParametric)
            If oADP IsNot Nothing Then
                lADPs.Add(oADP)
            End If
        Next

        Return lADPs
    End Function

    Private Function GetMullADPs() As List(Of AAdvacnedDrawingParametric)
        'Get Mull ADPs.
        Dim lMullADP As New List(Of AAdvacnedDrawingParametric)(AssignedWindowGroup.mulls.Count)
        ' A plain mull is added only if no windowset lists it among its own mulls. A segmented
        ' mull is replaced by its segments that have no BoundingADP.
        For Each oMull As Mull In AssignedWindowGroup.mulls
            Dim oADP As AAdvacnedDrawingParametric = TryCast(oMull.ADP, AAdvacnedDrawingParametric)
            If oADP IsNot Nothing Then
                'if segmented Mull we handle only the segments.
                Dim oMullADP As ASegmentedMullADP = TryCast(oADP, ASegmentedMullADP)
                If oMullADP Is Nothing Then
                    'check is it is owner by a Windowset
                    Dim bCheck As Boolean = True
                    For Each vs As AWindowset In AssignedWindowGroup.WindowSets
                        If vs.mulls.Contains(oMull) Then
                            bCheck = False
                            Exit For
                        End If
                    Next
                    If bCheck Then
                        lMullADP.Add(oADP)
                    End If
                    Continue For
                End If

                Dim lSegments As AMullSegmentADP() = oMullADP.GetSegments()
                For Each oSeg As AMullSegmentADP In lSegments
                    'Do not handle segments that are used as framing Sub Leafs (Brickmold, Jambs, etc).
                    If oSeg.BoundingADP Is Nothing Then
                        lMullADP.Add(oSeg)
                    End If
                Next

            End If
        Next

        Return lMullADP
    End Function

#End Region

    Protected Overrides Sub EUEFManagerRecalculate(RecalculationSource As AAdvacnedDrawingParametric, LastRecalculationSource As AAdvacnedDrawingParametric, RecalculationDirection As RecalculationDirections)
        'Update the Wrappers first.
        If WrapperADPs.ContainsKey(TargetWrapperADPKey) AndAlso SizeByWrapper Then

            WrapperADPs(TargetWrapperADPKey).Recalculate()
            SimpleCopyFromExisting(WrapperADPs(TargetWrapperADPKey).GenerateOffsetShape(WrapperADPs(TargetWrapperADPKey).AssignedOffsetSettings))

        End If

        'Do a regular Sizing & position.
        MyBase.EUEFManagerRecalculate(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        'Apply the inverse: First to all Wrappers.
        For Each oWrapper As AAdvacnedDrawingParametric In WrapperADPs.Values
            ' Every non-target wrapper gets the group shape with its inverse offset. The target
            ' wrapper is skipped here because it is handled below.
            If Not WrapperADPs.ContainsKey(TargetWrapperADPKey) OrElse oWrapper IsNot WrapperADPs(TargetWrapperADPKey) Then
                oWrapper.SimpleCopyFromExisting(GenerateOffsetShape(oWrapper.AssignedOffsetSettings.GenerateInverseOffsetSettings()))
            End If
        Next

        'Then to the Main leaf.
        If WrapperADPs.ContainsKey(TargetWrapperADPKey) AndAlso SizeByWrapper = False Then
            ' When sizing by frame, the target wrapper follows the group through the inverse
            ' offset, the reverse of the copy made before the base recalculation.
            WrapperADPs(TargetWrapperADPKey).SimpleCopyFromExisting(GenerateOffsetShape(WrapperADPs(TargetWrapperADPKey).AssignedOffsetSettings.GenerateInverseOffsetSettings()))
        End If

        'Fire most def recalc evnt.
        OnRecalculated(RecalculationSource, LastRecalculationSource, RecalculationDirection)

        'Fire Derived Class Specific Sync Event.
        If SyncingEnabled Then
            ' The sync request is raised only while SyncingEnabled is set.
            OnSyncToWindowRequestedFromRecalculation(RecalculationSource, LastRecalculationSource, RecalculationDirection)
        End If

    End Sub

    Public Overrides Function DrawMeLayers(Optional ByRef oALLayers As System.Collections.ArrayList = Nothing) As System.Collections.ArrayList
        ' Group layers come first, then each wrapper's layers in dictionary order.
        Dim aList As New ArrayList(MyBase.DrawMeLayers(oALLayers))

        'Draw the Wrappers
        For Each oWrapper As AAdvacnedDrawingParametric In WrapperADPs.Values
            aList.AddRange(oWrapper.DrawMeLayers(oALLayers))
        Next

        'Return the Array 
        Return aList
    End Function

    ''' <summary>
    ''' Base validation runs first and returns False early; the shape check runs only if it passes.
    ''' </summary>
    Public Overrides Function IsValidToRecalculate() As Boolean

        'Run initial validation
        If Not MyBase.IsValidToRecalculate() Then Return False

        'Check that ADP Shape is valid to recalculate.
        If Not IsShapeValidToRecalculate() Then Return False
        Return True
    End Function
End Class
