' Groups the mulls of a window group into sub-groups of windows that those mulls join, so a caller
' can find which windows are mulled together with a given window. Mulls are gathered from every
' windowset and window, de-duplicated and ordered by type. Each mull becomes a MullAdjoining that
' records the windows beside it. SubMullGroupParent walks those adjoinings in that order and
' creates, extends or merges SubMullGroup instances. GetSMGFromWindow runs that whole path for a
' window's group, then picks the sub-group holding the window and sorts its windows and mulls.
Imports System.Drawing
Public Class MullHelpers


    ''' <summary>
    ''' Gets the submull group containing ANY WINDOWS that is also in the same window group as the current window
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSMGFromWindow(ByVal oWindow As AWindow) As SubMullGroup
        ' Stays Nothing, and is returned as Nothing, when the window has no parent windowset or
        ' group, or when sub-groups exist but none of them contains this exact window object.
        Dim oSMG As SubMullGroup = Nothing
        If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.ParentWindowGroup Is Nothing Then
            Dim oSmgp As SubMullGroupParent = Nothing
            ' With CombineOnType False, each window beside a TerminatingMulls mull gets its own
            ' single-window group, and windows joined by mulls of any other type are merged into
            ' shared groups. No adjacency collection is passed, so one is built from the window
            ' group.
            oSmgp = GetSubMullGroups(oWindow.ParentWindowset.ParentWindowGroup, MullTypes.TerminatingMulls, False)
            'First loop through SubMullGroupchildren and look for an individual window match;
            'If none is found then loop through againand look for the window in the non-mulled category
            If Not oSmgp Is Nothing Then
                ' The adjacency order puts terminating mulls first, so terminating single-window
                ' groups exist before other mulls are processed. The merge step ignores groups of
                ' the target type, so a window can sit in both kinds of group. This first pass
                ' makes the merged, non-terminating group win.
                If oSmgp.SubMullGroups.Count > 0 Then
                    For Each oSMGT As SubMullGroup In oSmgp.SubMullGroups
                        Select Case oSMGT.SubGroupType
                            ' Case Is <> matches every type except TerminatingMulls. Exit For
                            ' below leaves only the window loop, so the check after End Select is
                            ' what stops the group loop.
                            Case Is <> MullTypes.TerminatingMulls
                                For Each oW As AWindow In oSMGT.WIDs
                                    If oW Is oWindow Then
                                        oSMG = oSMGT
                                        Exit For
                                    End If
                                Next
                        End Select
                        If Not oSMG Is Nothing Then Exit For
                    Next
                    ' Second pass, reached only when no non-terminating group held the window:
                    ' fall back to a terminating group that contains it.
                    If oSMG Is Nothing Then
                        For Each oSMGT As SubMullGroup In oSmgp.SubMullGroups
                            Select Case oSMGT.SubGroupType
                                Case MullTypes.TerminatingMulls
                                    For Each oW As AWindow In oSMGT.WIDs
                                        If oW Is oWindow Then
                                            oSMG = oSMGT
                                            Exit For
                                        End If
                                    Next
                            End Select
                            If Not oSMG Is Nothing Then Exit For
                        Next
                    End If
                Else
                    ' Reached when the group yields no sub-groups at all. A one-window terminating
                    ' group with no mulls is made up, so the caller still gets a result.
                    Dim oTSMG As New SubMullGroup
                    oTSMG.AddWindow(oWindow)
                    oTSMG.SubGroupType = MullTypes.TerminatingMulls
                    oSMG = oTSMG
                End If
            End If
        End If
        If Not oSMG Is Nothing Then
            ' Windows are put in the order defined by IMulledStartYXComparer. Mulls are reordered
            ' separately in the next call, because the comparer only sorts the window list.
            oSMG.WIDs.Sort(New IMulledStartYXComparer)
            'Now sort mulls in the Oder they appear in the Window Group;
            SortMullsSameAsWindowGroup(oSMG, oWindow)
        End If
        Return oSMG
    End Function

    ''' <summary>
    ''' Gets SUBMULLGROUP PARENT based on a windowgroup and mulltype
    ''' </summary>
    ''' <param name="oWG"></param>
    ''' <param name="MullType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSubMullGroups(ByVal oWG As AWindowGroup, ByVal MullType As MullTypes) As SubMullGroupParent
        ' Uses the defaults: adjacency is built from the window group, and CombineOnType is True.
        Return GetSubMullGroups(oWG, MullType, Nothing, True)
    End Function

    ''' <summary>
    ''' Gets SUBMULLGROUP PARENT based on a windowgroup, mulltype and Mull adjoinings
    ''' </summary>
    ''' <param name="oWG"></param>
    ''' <param name="MullType"></param>
    ''' <param name="oMullAdjColl"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSubMullGroups(ByVal oWG As AWindowGroup, ByVal MullType As MullTypes, ByVal oMullAdjColl As MullAdjoiningCollection) As SubMullGroupParent
        ' CombineOnType defaults to True. A Nothing collection is still replaced by one built from
        ' the group.
        Return GetSubMullGroups(oWG, MullType, oMullAdjColl, True)
    End Function


    ''' <summary>
    ''' Gets the submullgroup based on WG, Mulltype and bcombineByType
    ''' </summary>
    ''' <param name="oWG"></param>
    ''' <param name="MullType"></param>
    ''' <param name="CombineOnType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSubMullGroups(ByVal oWG As AWindowGroup, ByVal MullType As MullTypes, ByVal CombineOnType As Boolean) As SubMullGroupParent
        ' Adjacency is built from the group, because Nothing is passed for the collection.
        Return GetSubMullGroups(oWG, MullType, Nothing, CombineOnType)
    End Function

    ''' <summary>
    ''' Gets the submullgroup parent based on the WG, Mulltype and bcombineOnType
    ''' </summary>
    ''' <param name="oWG"></param>
    ''' <param name="MullType"></param>
    ''' <param name="oMullAdjColl"></param>
    ''' <param name="CombineOnType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSubMullGroups(ByVal oWG As AWindowGroup, ByVal MullType As MullTypes, ByVal oMullAdjColl As MullAdjoiningCollection, ByVal CombineOnType As Boolean) As SubMullGroupParent
        ' A caller-supplied collection is used as it is, so it can be reused across calls. Only
        ' Nothing triggers a fresh build from the group.
        If IsNothing(oMullAdjColl) Then oMullAdjColl = BuildMullAdjCollection(oWG)
        ' The constructor does all the grouping, so the returned parent already holds its
        ' SubMullGroups.
        Dim oSubMullGroupParentT As New SubMullGroupParent(oWG, oMullAdjColl, MullType, CombineOnType)
        Return oSubMullGroupParentT
    End Function

    ''' <summary>
    ''' Makes an adjacency collection based on the window group.  Make sure that geometry updates are up-to-date before calling this method.
    ''' </summary>
    ''' <param name="oWindowgroup"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function BuildMullAdjCollection(ByVal oWindowgroup As AWindowGroup) As MullAdjoiningCollection
        Dim oMullAdjColl As New MullAdjoiningCollection
        ' The mull order here is GetAllMulls' type order. SubMullGroupParent processes adjoinings
        ' in this order, and that decides which groups exist before later mulls look for them.
        Dim alMullList As MullList = GetAllMulls(oWindowgroup)
        If Not IsNothing(alMullList) Then
            For Each om As Mull In alMullList
                If Not IsNothing(om) Then
                    ' The two-argument constructor fills the side lists. It falls back to
                    ' windowset mull references when the mull carries no side lists of its own.
                    oMullAdjColl.Add(New MullAdjoining(om, oWindowgroup))
                End If
            Next
        End If
        Return oMullAdjColl

    End Function

    ''' <summary>
    ''' Gets a list of all mulls in an owg in SORTED ORDER
    ''' </summary>
    ''' <param name="owg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetAllMulls(ByVal owg As AWindowGroup) As MullList
        Dim FactoryMulls As MullList = Nothing
        Dim AlignedMulls As MullList = Nothing
        Dim FieldMulls As MullList = Nothing
        Dim CommonFrameMulls As MullList = Nothing
        ' The four per-type lists come back through ByRef but are dropped. Only the combined,
        ' ordered list is returned.
        Dim AllSortedMulls As MullList = GetSortedMulls(owg, FactoryMulls, AlignedMulls, FieldMulls, CommonFrameMulls)
        Return AllSortedMulls
    End Function

    ''' <summary>
    ''' Gets mulls organized first by aligned mulls (top to bottom), followed by non-aligned mulls that are from a factory, followed by common frame mulls
    ''' </summary>
    ''' <param name="owg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSortedMulls(ByVal owg As AWindowGroup, ByRef FactoryMulls As MullList, ByRef AlignedMulls As MullList, ByRef FieldMulls As MullList, ByRef CommonFrameMulls As MullList) As MullList
        Dim AllMulls As New MullList

        ' owg and its WindowSets must not be Nothing here. This shared version has no guard.
        For Each oWindowset As AWindowset In owg.WindowSets
            '1. Get all vertical mulls
            For Each mull As Mull In oWindowset.mulls
                AllMulls.Add(mull)
            Next
            '2. Get all right + left ends of horizontal mulls
            If Not oWindowset.RightMull Is Nothing Then
                AllMulls.Add(oWindowset.RightMull)
            End If
            If Not oWindowset.LeftMull Is Nothing Then
                AllMulls.Add(oWindowset.LeftMull)
            End If

            ' Each entry of Windows must convert to Window, or CType raises InvalidCastException.
            ' Only TopMull and BottomMull are read from each window here, not RightMull.
            For i As Integer = 0 To oWindowset.Windows.Count - 1
                Dim oWindow As Window = CType(oWindowset.Windows(i), Window)
                '3. Get all top ends of horizontal mulls
                If Not oWindow.TopMull Is Nothing Then
                    AllMulls.Add(oWindow.TopMull)
                End If

                '4. Get all bottom ends of horizontal mulls
                If Not oWindow.BottomMull Is Nothing Then
                    AllMulls.Add(oWindow.BottomMull)
                End If
            Next
        Next

        ' A mull counts as a duplicate only when the very same object is already kept, because the
        ' last test requires reference identity. The geometry tests can only agree with that. For
        ' example, one Mull object reached as one window's BottomMull and as another's TopMull is
        ' kept once, while two distinct objects with equal geometry are both kept.
        Dim KeyMulls As New MullList
        For Each oMull As Mull In AllMulls
            ' The first mull is kept without comparison. Continue For skips the search for it.
            If KeyMulls.Count = 0 Then KeyMulls.Add(oMull) : Continue For
            Dim bfound As Boolean = False
            For Each oKeyMull As Mull In KeyMulls
                bfound = True
                If Not oKeyMull.Height = oMull.Height Then bfound = False
                If Not oKeyMull.MullOrientation = oMull.MullOrientation Then bfound = False
                If Not oKeyMull.StartX = oMull.StartX Then bfound = False
                If Not oKeyMull.StartY = oMull.StartY Then bfound = False
                If Not oKeyMull.Width = oMull.Width Then bfound = False
                If Not oKeyMull Is oMull Then bfound = False
                If bfound Then Exit For
            Next
            If Not bfound Then KeyMulls.Add(oMull)
        Next

        Dim alAlignedMulls As New MullList
        Dim alFactoryMulls As New MullList
        Dim alFieldMulls As New MullList
        Dim alCommonFrameMulls As New MullList

        'now Parse the allmulls array into different mull type arrays
        For Each oMull As Mull In KeyMulls
            ' Mulls are bucketed by MullType. A mull of any type outside these four is left out of
            ' the result.
            If oMull.MullType = MullTypes.TerminatingMulls Then
                alAlignedMulls.Add(oMull)
            ElseIf oMull.MullType = MullTypes.FactoryMulls Then
                alFactoryMulls.Add(oMull)
            ElseIf oMull.MullType = MullTypes.FieldMulls Then
                alFieldMulls.Add(oMull)
            ElseIf oMull.MullType = MullTypes.CommonFrame Then
                alCommonFrameMulls.Add(oMull)
            End If
        Next
        'return in following order:
        '1. Aligned mulls (horizontal allmulls)
        'then 2. factory mulls (vertical allmulls)
        'then 3. field mulls
        'then 4 common frames

        AllMulls = New MullList
        ' Within each bucket the order is collection order: windowsets in sequence, and for each
        ' windowset its mulls, RightMull, LeftMull, then each window's TopMull and BottomMull.
        AllMulls.AddRange(alAlignedMulls)
        AllMulls.AddRange(alFactoryMulls)
        AllMulls.AddRange(alFieldMulls)
        AllMulls.AddRange(alCommonFrameMulls)
        ' The ByRef outputs are replaced with the new bucket lists, so any lists the caller passed
        ' in are not read.
        AlignedMulls = alAlignedMulls
        FactoryMulls = alFactoryMulls
        FieldMulls = alFieldMulls
        CommonFrameMulls = alCommonFrameMulls
        Return AllMulls
    End Function

    ''' <summary>
    ''' Reorders smg.Mulls to follow owg.mulls. For example, a group holding [B, A] in a window
    ''' group listing [A, C, B] becomes [A, B]. Mulls of the group that are not in owg.mulls stop
    ''' the reorder.
    ''' </summary>
    Private Shared Sub SortMullsSameAsWindowGroup(ByRef smg As SubMullGroup, ByVal oWindow As AWindow)
        Dim NewMullSet As New MullList
        Dim owg As AWindowGroup = Nothing
        If Not oWindow Is Nothing AndAlso Not oWindow.ParentWindowset Is Nothing Then
            owg = oWindow.ParentWindowset.ParentWindowGroup
            If Not owg Is Nothing Then
                For Each oMull As Mull In owg.mulls
                    If smg.Mulls.Contains(oMull) Then
                        NewMullSet.Add(oMull)
                    End If
                Next
                ' The list is replaced only when the counts match, meaning every group mull was
                ' found. Otherwise the existing order is kept.
                If NewMullSet.Count = smg.Mulls.Count Then smg.Mulls = NewMullSet
            End If
        End If
    End Sub

    ''' <summary>
    ''' Wraps one mull with the windows on each side of it in a window group, and with which of its
    ''' ends meet another mull. The side lists come from SetAdjoinings. The end touches are set only
    ''' by SetPerimeterTouches.
    ''' </summary>
    Public Class MullAdjoining
        Private m_mull As Mull
        Private m_owg As AWindowGroup
        Private m_AdjoiningWindows As WindowList
        Private m_LeftWindows As WindowList
        Private m_RightWindows As WindowList
        Private m_BottomWindows As WindowList
        Private m_TopWindows As WindowList
        ''' <summary>
        ''' OriginalMull is only stored and read back here. Its MullID feeds MullKey.
        ''' </summary>
        Private m_oOriginalMull As Mull
        Private m_CombinedMulls As MullList
        Public Property CombinedMulls() As MullList
            Get
                ' Created on first read, so the getter never returns Nothing, even after Nothing
                ' has been assigned.
                If IsNothing(m_CombinedMulls) Then m_CombinedMulls = New MullList
                Return m_CombinedMulls
            End Get
            Set(ByVal value As MullList)
                m_CombinedMulls = value
            End Set
        End Property
        Public Property Mull() As Mull
            Get
                Return m_mull
            End Get
            Set(ByVal Value As Mull)
                m_mull = Value
            End Set
        End Property

        Public Property OriginalMull() As Mull
            Get
                Return m_oOriginalMull
            End Get
            Set(ByVal value As Mull)
                m_oOriginalMull = value
            End Set
        End Property
        ''' <summary>
        ''' SetAdjoinings fills this with the left, right, bottom and top windows joined together.
        ''' Setting the side lists directly does not rebuild it.
        ''' </summary>
        Public Property AdjoingWindows() As WindowList
            Get
                ' Like the other side-list getters, it creates an empty list on first read, so
                ' callers can iterate without a Nothing check.
                If m_AdjoiningWindows Is Nothing Then m_AdjoiningWindows = New WindowList
                Return m_AdjoiningWindows
            End Get
            Set(ByVal Value As WindowList)
                m_AdjoiningWindows = Value
            End Set
        End Property

        Public Property LeftWindows() As WindowList
            Get
                If m_LeftWindows Is Nothing Then m_LeftWindows = New WindowList
                Return m_LeftWindows
            End Get
            Set(ByVal Value As WindowList)
                m_LeftWindows = Value
            End Set
        End Property

        Public Property RightWindows() As WindowList
            Get
                If m_RightWindows Is Nothing Then m_RightWindows = New WindowList
                Return m_RightWindows
            End Get
            Set(ByVal Value As WindowList)
                m_RightWindows = Value
            End Set
        End Property


        Public Property BottomWindows() As WindowList
            Get
                If m_BottomWindows Is Nothing Then m_BottomWindows = New WindowList
                Return m_BottomWindows
            End Get
            Set(ByVal Value As WindowList)
                m_BottomWindows = Value
            End Set
        End Property

        Public Property TopWindows() As WindowList
            Get
                If m_TopWindows Is Nothing Then m_TopWindows = New WindowList
                Return m_TopWindows
            End Get
            Set(ByVal Value As WindowList)
                m_TopWindows = Value
            End Set
        End Property

        Public Property WindowGroup() As AWindowGroup
            Get
                Return m_owg
            End Get
            Set(ByVal Value As AWindowGroup)
                m_owg = Value
            End Set
        End Property
        ''' <summary>
        ''' Each holds the last mull that SetPerimeterTouches found meeting that end. Nothing means
        ''' no meeting mull was recorded.
        ''' </summary>
        Private LeftEndTouch As Mull
        Private RightEndTouch As Mull
        Private BottomEndTouch As Mull
        Private TopEndTouch As Mull
        ''' <summary>
        ''' True when no mull was recorded at the left end. All four perimeter properties read True
        ''' until SetPerimeterTouches has run.
        ''' </summary>
        Public ReadOnly Property LeftTouchPerimeter() As Boolean
            Get
                If IsNothing(LeftEndTouch) Then
                    Return True
                End If
                Return False
            End Get
        End Property
        Public ReadOnly Property RightTouchPerimeter() As Boolean
            Get
                If IsNothing(RightEndTouch) Then
                    Return True
                End If
                Return False
            End Get
        End Property

        Public ReadOnly Property TopTouchPerimeter() As Boolean
            Get
                If IsNothing(TopEndTouch) Then
                    Return True
                End If
                Return False
            End Get
        End Property
        Public ReadOnly Property BottomTouchPerimeter() As Boolean
            Get
                If IsNothing(BottomEndTouch) Then
                    Return True
                End If
                Return False
            End Get
        End Property
#Region "Constructors"
        ''' <summary>
        ''' Starts with empty side lists and no mull or group. SetAdjoinings can fill them later.
        ''' </summary>
        Public Sub New()
            m_AdjoiningWindows = New WindowList
            m_LeftWindows = New WindowList
            m_RightWindows = New WindowList
            m_BottomWindows = New WindowList
            m_TopWindows = New WindowList

        End Sub
        ''' <summary>
        ''' Leaves the group Nothing, so SetAdjoinings only copies the mull's own side lists. Fields
        ''' it leaves unset are created empty on first property read.
        ''' </summary>
        Public Sub New(ByVal mull As Mull)
            If Not IsNothing(mull) Then
                m_mull = mull
                SetAdjoinings(m_mull)
            End If
        End Sub
        ''' <summary>
        ''' Both arguments are required. If either is Nothing, the object is left with no mull, no
        ''' group and unset lists.
        ''' </summary>
        Public Sub New(ByVal mull As Mull, ByVal owg As AWindowGroup)
            If Not IsNothing(mull) AndAlso Not IsNothing(owg) Then
                m_mull = mull
                m_owg = owg
                m_AdjoiningWindows = New WindowList
                m_LeftWindows = New WindowList
                m_RightWindows = New WindowList
                m_BottomWindows = New WindowList
                m_TopWindows = New WindowList
                SetAdjoinings(m_mull, m_owg)
            End If

        End Sub
        ''' <summary>
        ''' Takes the given bottom and top lists as they are and does not call SetAdjoinings. Left,
        ''' right and AdjoingWindows therefore start empty. Any Nothing argument leaves every field
        ''' unset.
        ''' </summary>
        Public Sub New(ByVal mull As Mull, ByVal owg As AWindowGroup, ByVal BottomWindowList As WindowList, ByVal TopWindowList As WindowList)
            If Not IsNothing(mull) AndAlso Not IsNothing(owg) AndAlso Not IsNothing(BottomWindowList) AndAlso Not IsNothing(TopWindowList) Then

                m_mull = mull
                m_owg = owg
                m_BottomWindows = BottomWindowList
                m_TopWindows = TopWindowList
                m_LeftWindows = New WindowList
                m_RightWindows = New WindowList
                m_AdjoiningWindows = New WindowList
            End If
        End Sub


#End Region

#Region "Set adjacent window methods"

        ''' <summary>
        ''' Passes no group, so there is no windowset fallback. Only the mull's own side lists are
        ''' used.
        ''' </summary>
        Public Sub SetAdjoinings(ByVal mull As Mull)
            SetAdjoinings(mull, Nothing)
        End Sub


        ''' <summary>
        ''' Sets up the mull's adjoing windows arrays; adjoining are either left,move, top, bottom
        ''' It also sets up arrays for all of the windows on all 4 sides 
        ''' </summary>
        ''' <param name="mull"></param>
        ''' <param name="owg"></param>
        ''' <remarks></remarks>
        Public Sub SetAdjoinings(ByVal mull As Mull, ByVal owg As AWindowGroup)
            ' Side lists are built into locals first and copied to the fields only when non-empty.
            ' A mull with no neighbours leaves the current fields untouched.
            Dim oAllWindows As New WindowList
            Dim alBottomWindows As WindowList
            Dim alLeftWindows As New WindowList
            Dim alRightWindows As New WindowList
            alBottomWindows = New WindowList
            Dim alTopWindows As New WindowList

            ' With no mull there is nothing to look up. The fields keep their values.
            If mull Is Nothing Then
                Exit Sub
            End If

            ' The mull's own side lists are copied, not shared, so later changes to the mull's
            ' lists do not reach this object.
            If Not mull.LeftWindows Is Nothing Then
                alLeftWindows.AddRange(mull.LeftWindows)
            End If
            If Not mull.RightWindows Is Nothing Then
                alRightWindows.AddRange(mull.RightWindows)
            End If
            If Not mull.TopWindows Is Nothing Then
                alTopWindows.AddRange(mull.TopWindows)
            End If
            If Not mull.BottomWindows Is Nothing Then
                alBottomWindows.AddRange(mull.BottomWindows)
            End If


            ' The fallback runs only when the mull has no neighbours on any side and a group is
            ' given. It derives neighbours from the windowsets that reference this mull.
            If alLeftWindows.Count = 0 AndAlso alRightWindows.Count = 0 AndAlso alTopWindows.Count = 0 AndAlso alBottomWindows.Count = 0 AndAlso Not IsNothing(owg) Then
                For Each oWindowset As Windowset In owg.WindowSets
                    ' A windowset's LeftMull matches by reference or by equal MullID text. Or
                    ' evaluates both sides, so MullID is always read. When it matches, the
                    ' windowset's first window lies to the right of the mull.
                    If Not IsNothing(oWindowset.LeftMull) AndAlso (oWindowset.LeftMull Is mull Or oWindowset.LeftMull.MullID.ToString = mull.MullID.ToString) Then
                        If oWindowset.Windows.Count > 0 Then
                            alRightWindows.Add(oWindowset.Windows(0))
                        End If
                    ElseIf Not IsNothing(oWindowset.RightMull) Then
                        If (oWindowset.RightMull Is mull Or oWindowset.RightMull.MullID.ToString = mull.MullID.ToString) AndAlso Not IsNothing(oWindowset.Windows) Then
                            Dim i As Integer = oWindowset.Windows.Count - 1
                            alLeftWindows.Add(oWindowset.Windows(i))
                        End If
                    End If

                    ' BottomMulls is scanned only when TopMulls is Nothing. A TopMulls match adds
                    ' the windowset's first window, and a BottomMulls match adds its last window.
                    If Not IsNothing(oWindowset.TopMulls) Then
                        For Each oBottomTopMull As Mull In oWindowset.TopMulls
                            If oBottomTopMull Is mull Or oBottomTopMull.MullID.ToString = mull.MullID.ToString Then
                                alTopWindows.Add(oWindowset.Windows(0))
                            End If
                        Next
                    ElseIf Not oWindowset.BottomMulls Is Nothing Then
                        For Each oBottomMull As Mull In oWindowset.BottomMulls
                            If oBottomMull Is mull Or oBottomMull.MullID.ToString = mull.MullID.ToString Then
                                Dim i As Integer = oWindowset.Windows.Count - 1
                                alBottomWindows.Add(oWindowset.Windows(i))
                            End If
                        Next
                    End If
                Next

            End If

            ' Only non-empty lists replace the fields. An empty side keeps whatever list the field
            ' already held.
            If Not IsNothing(alLeftWindows) Then
                If alLeftWindows.Count > 0 Then
                    oAllWindows.AddRange(alLeftWindows)
                    m_LeftWindows = alLeftWindows
                End If
            End If
            If Not IsNothing(alRightWindows) Then
                If alRightWindows.Count > 0 Then
                    oAllWindows.AddRange(alRightWindows)
                    m_RightWindows = alRightWindows
                End If
            End If
            If Not IsNothing(alBottomWindows) Then
                If alBottomWindows.Count > 0 Then
                    oAllWindows.AddRange(alBottomWindows)
                    m_BottomWindows = alBottomWindows
                End If
            End If
            If Not IsNothing(alTopWindows) Then
                If alTopWindows.Count > 0 Then
                    oAllWindows.AddRange(alTopWindows)
                    m_TopWindows = alTopWindows
                End If
            End If
            ' The combined list keeps the order left, right, bottom, top. A window found on two
            ' sides appears twice.
            If Not IsNothing(oAllWindows) Then
                If oAllWindows.Count > 0 Then
                    m_AdjoiningWindows = oAllWindows
                End If
            End If
        End Sub

#End Region

#Region "Related Utility"

        ''' <summary>
        ''' Joins the original mull's ID text, StartX and StartY with no separator, using empty text
        ''' for a missing mull. For example, an ID whose text is 7 with StartX 12 and StartY 30
        ''' gives "71230".
        ''' </summary>
        Public ReadOnly Property MullKey() As String
            Get
                Dim stOriginalMullID As String = ""
                Dim stStartX As String = ""
                Dim stStartY As String = ""
                If Not IsNothing(m_oOriginalMull) Then
                    stOriginalMullID = m_oOriginalMull.MullID.ToString
                End If
                If Not IsNothing(m_mull) Then
                    stStartX = m_mull.StartX
                    stStartY = m_mull.StartY

                End If
                Return stOriginalMullID & stStartX & stStartY
            End Get

        End Property
        ''' <summary>
        ''' Inserts or overwrites the value under Key. A Nothing key is ignored and the bag is left
        ''' unchanged.
        ''' </summary>
        Public Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)
            If Not IsNothing(Key) Then
                If APropertyBag.Contains(Key) Then
                    APropertyBag.Item(Key) = Value
                Else
                    APropertyBag.Add(Key, Value)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Returns Nothing when the bag or key is Nothing. A Hashtable also returns Nothing for a
        ''' missing key.
        ''' </summary>
        Public Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
            Dim oPropertyToGet As Object = Nothing
            If Not IsNothing(APropertyBag) AndAlso Not IsNothing(FindKey) Then
                oPropertyToGet = APropertyBag.Item(FindKey)
            End If
            Return oPropertyToGet
        End Function
#End Region

#Region "Mull processing methods"
        ''' <summary>
        ''' Gets a list of all mulls in an owg in SORTED ORDER
        ''' </summary>
        ''' <param name="owg"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetAllMulls(ByVal owg As AWindowGroup) As MullList
            ' This instance copy is what SetPerimeterTouches uses. It calls the instance
            ' GetSortedMulls, not the shared one.
            Dim FactoryMulls As MullList = Nothing
            Dim AlignedMulls As MullList = Nothing
            Dim FieldMulls As MullList = Nothing
            Dim CommonFrameMulls As MullList = Nothing
            Dim AllSortedMulls As MullList = GetSortedMulls(owg, FactoryMulls, AlignedMulls, FieldMulls, CommonFrameMulls)
            Return AllSortedMulls
        End Function

        ''' <summary>
        ''' Gets mulls organized first by aligned mulls (top to bottom), followed by non-aligned mulls that are from a factory, followed by common frame mulls
        ''' </summary>
        ''' <param name="owg"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetSortedMulls(ByVal owg As AWindowGroup, ByRef FactoryMulls As MullList, ByRef AlignedMulls As MullList, ByRef FieldMulls As MullList, ByRef CommonFrameMulls As MullList) As MullList
            Dim AllMulls As New MullList

            ' A Nothing group or WindowSets collects nothing. The method then returns an empty
            ' list and empty ByRef lists.
            If Not IsNothing(owg) AndAlso Not IsNothing(owg.WindowSets) Then
                For Each oWindowset As AWindowset In owg.WindowSets
                    '1. Get all vertical mulls
                    For Each mull As Mull In oWindowset.mulls
                        AllMulls.Add(mull)
                    Next
                    '2. Get all right + left ends of horizontal mulls
                    If Not oWindowset.RightMull Is Nothing Then
                        AllMulls.Add(oWindowset.RightMull)
                    End If
                    If Not oWindowset.LeftMull Is Nothing Then
                        AllMulls.Add(oWindowset.LeftMull)
                    End If

                    For i As Integer = 0 To oWindowset.Windows.Count - 1
                        Dim oWindow As Window = CType(oWindowset.Windows(i), Window)
                        '3. Get all top ends of horizontal mulls
                        If Not oWindow.TopMull Is Nothing Then
                            AllMulls.Add(oWindow.TopMull)
                        End If

                        ' Unlike the shared version, each window's RightMull is also collected
                        ' here.
                        If Not oWindow.RightMull Is Nothing Then
                            AllMulls.Add(oWindow.RightMull)
                        End If

                        '4. Get all bottom ends of horizontal mulls
                        If Not oWindow.BottomMull Is Nothing Then
                            AllMulls.Add(oWindow.BottomMull)
                        End If
                    Next
                Next
            End If

            Dim KeyMulls As New MullList
            For Each oMull As Mull In AllMulls
                If KeyMulls.Count = 0 Then KeyMulls.Add(oMull) : Continue For
                Dim bfound As Boolean = False
                ' Same reference-identity rule as the shared version: only the very same Mull
                ' object already kept counts as a duplicate.
                For Each oKeyMull As Mull In KeyMulls
                    bfound = True
                    If Not oKeyMull.Height = oMull.Height Then bfound = False
                    If Not oKeyMull.MullOrientation = oMull.MullOrientation Then bfound = False
                    If Not oKeyMull.StartX = oMull.StartX Then bfound = False
                    If Not oKeyMull.StartY = oMull.StartY Then bfound = False
                    If Not oKeyMull.Width = oMull.Width Then bfound = False
                    If Not oKeyMull Is oMull Then bfound = False
                    If bfound Then Exit For
                Next
                If Not bfound Then KeyMulls.Add(oMull)
            Next

            Dim alAlignedMulls As New MullList
            Dim alFactoryMulls As New MullList
            Dim alFieldMulls As New MullList
            Dim alCommonFrameMulls As New MullList

            'now Parse the allmulls array into different mull type arrays
            For Each oMull As Mull In KeyMulls
                ' Same type bucketing as the shared version. Mulls of other types are dropped.
                If oMull.MullType = MullTypes.TerminatingMulls Then
                    alAlignedMulls.Add(oMull)
                ElseIf oMull.MullType = MullTypes.FactoryMulls Then
                    alFactoryMulls.Add(oMull)
                ElseIf oMull.MullType = MullTypes.FieldMulls Then
                    alFieldMulls.Add(oMull)
                ElseIf oMull.MullType = MullTypes.CommonFrame Then
                    alCommonFrameMulls.Add(oMull)
                End If
            Next
            'return in following order:
            '1. Aligned mulls (horizontal allmulls)
            'then 2. factory mulls (vertical allmulls)
            'then 3. field mulls
            'then 4 common frames

            AllMulls = New MullList
            AllMulls.AddRange(alAlignedMulls)
            AllMulls.AddRange(alFactoryMulls)
            AllMulls.AddRange(alFieldMulls)
            AllMulls.AddRange(alCommonFrameMulls)
            AlignedMulls = alAlignedMulls
            FactoryMulls = alFactoryMulls
            FieldMulls = alFieldMulls
            CommonFrameMulls = alCommonFrameMulls
            Return AllMulls
        End Function

        ''' <summary>
        ''' Does nothing without a group. Otherwise it compares this mull against every mull in the
        ''' group.
        ''' </summary>
        Public Sub SetPerimeterTouches()
            If Not IsNothing(m_owg) Then
                Dim CompareMulls As MullList = GetAllMulls(m_owg)
                SetPerimeterTouches(CompareMulls)
            End If
        End Sub

        ''' <summary>
        ''' Touch fields are not cleared first. Touches from an earlier run stay unless a later
        ''' match overwrites them, and the last matching mull in the list wins.
        ''' </summary>
        Public Sub SetPerimeterTouches(ByVal CompareMulls As MullList)
            If Not IsNothing(CompareMulls) Then
                For Each oCompareMull As Mull In CompareMulls
                    ' The list includes this mull itself, but MullsIntersect returns False for
                    ' mulls of equal orientation, so self-comparison records nothing.
                    MullsIntersect(Me.Mull, oCompareMull)
                Next
            End If
        End Sub

#Region "Adjoining how methods"


        ''' <summary>
        ''' Checks to see if a HORIZON Mull touches a Vert Mull other than at the end points
        ''' </summary>
        ''' <param name="HMull"></param>
        ''' <param name="vMull"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function HmullIntersectsVMull(ByVal HMull As Mull, ByVal vMull As Mull) As Boolean
            ' The HMull parameter is the compared mull and vMull is the owning mull, as
            ' MullsIntersect passes them. The compared mull's x-range and its top and bottom edges
            ' y1 and y3 are tested against the owning mull's start and end in y.
            Dim xmin As Single = HMull.StartX
            Dim y1 As Single = HMull.StartY
            Dim x2 As Single = HMull.StartX + HMull.Width
            Dim y3 As Single = HMull.StartY + HMull.Height
            If Not IsNothing(vMull) Then

                Dim bIntersect As Boolean = True
                ' A compared mull of type TerminatingMulls never counts as a touch.
                Select Case HMull.MullType
                    Case MullTypes.TerminatingMulls
                        bIntersect = False
                End Select

                If bIntersect Then
                    ' The compared x-range must reach vMull.StartX, and it must either cover
                    ' vMull's full width or end exactly at its StartX. For example, x 0 to 50
                    ' against StartX 50 with Width 2 passes because x2 equals StartX.
                    If (xmin <= vMull.StartX And x2 >= vMull.StartX) AndAlso (xmin <= vMull.StartX + vMull.Width And _
                        ((x2 >= vMull.StartX + vMull.Width) Or x2 = vMull.StartX)) Then
                        ' Edges are compared with exact Single equality and no tolerance. An edge
                        ' at vMull.StartY records the compared mull as the bottom-end touch, and
                        ' an edge at StartY plus Height records it as the top-end touch.
                        If y1 = vMull.StartY Or y3 = vMull.StartY Then
                            BottomEndTouch = HMull
                            Return True
                        ElseIf y1 = vMull.StartY + vMull.Height Or y3 = vMull.StartY + vMull.Height Then
                            TopEndTouch = HMull
                            Return True
                        End If
                    End If
                Else
                    Return False
                End If

            End If
            Return False
        End Function

        Private Function VmullIntersectsHMull(ByVal HMull As Mull, ByVal vMull As Mull) As Boolean
            ' Here HMull is the owning mull and vMull the compared one. For example, owning StartX
            ' 0, Width 50, StartY 10, Height 2 against compared StartX 50, Width 2, StartY 0,
            ' Height 100: y 10 to 12 lies within 0 to 100, xmin 0 matches neither 50 nor 52, but
            ' x2 50 equals 50, so the right-end touch is recorded.
            Dim xmin As Single = HMull.StartX
            Dim y1 As Single = HMull.StartY
            Dim x2 As Single = HMull.StartX + HMull.Width
            Dim y3 As Single = HMull.StartY + HMull.Height
            Dim ymin As Single = y1 + HMull.Height
            If Not IsNothing(vMull) Then

                Dim bIntersect As Boolean = True
                ' A compared mull of type TerminatingMulls never counts as a touch.
                Select Case vMull.MullType
                    Case MullTypes.TerminatingMulls
                        bIntersect = False
                End Select

                If bIntersect Then
                    ' The owning mull's y-span must lie inside the compared mull's. Then its start
                    ' x or end x must equal one side of the compared mull exactly.
                    If y1 >= vMull.StartY And y3 <= vMull.StartY + vMull.Height Then
                        If xmin = vMull.StartX Or xmin = vMull.StartX + vMull.Width Then
                            LeftEndTouch = vMull
                            Return True
                        ElseIf x2 = vMull.StartX Or x2 = vMull.StartX + vMull.Width Then
                            RightEndTouch = vMull
                            Return True
                        End If
                    End If
                Else
                    Return False
                End If

            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns False when either mull is Nothing or both share an orientation. Only a
        ''' start-end/top-bottom pair is tested, and which helper runs depends on Mull1's
        ''' orientation.
        ''' </summary>
        Private Function MullsIntersect(ByVal Mull1 As Mull, ByVal Mull2 As Mull) As Boolean
            MullsIntersect = False
            If Not IsNothing(Mull1) AndAlso Not IsNothing(Mull2) Then
                If Mull1.MullOrientation = Mull2.MullOrientation Then
                    Return False
                End If
                Select Case Mull1.MullOrientation
                    Case MullOrientations.AlongStartEndAxis
                        Select Case Mull2.MullOrientation
                            Case MullOrientations.AlongTopBottomAxis
                                ' Mull1 is passed as the first argument, so an owning mull along
                                ' the start-end axis can record left-end or right-end touches.
                                MullsIntersect = VmullIntersectsHMull(Mull1, Mull2)
                        End Select
                    Case MullOrientations.AlongTopBottomAxis
                        Select Case Mull2.MullOrientation
                            Case MullOrientations.AlongStartEndAxis
                                ' The arguments are swapped, so an owning mull along the
                                ' top-bottom axis can record top-end or bottom-end touches.
                                MullsIntersect = HmullIntersectsVMull(Mull2, Mull1)
                        End Select
                End Select
            End If
            Return MullsIntersect
        End Function
#End Region
#End Region

    End Class

#Region "Adjoing mulls collection class"
    ''' <summary>
    ''' Typed list of MullAdjoining built on CollectionBase. SubMullGroupParent enumerates it in
    ''' insertion order.
    ''' </summary>
    Public Class MullAdjoiningCollection
        Inherits CollectionBase

        ''' <summary>
        ''' Stored separately from the items. Add and AddRange do not update it.
        ''' </summary>
        Private m_alMulls As New MullList
        ''' <summary>
        ''' Nothing entries are skipped, so enumeration can treat every item as a MullAdjoining.
        ''' </summary>
        Public Sub Add(ByVal mulladj As MullAdjoining)
            If Not IsNothing(mulladj) Then
                List.Add(mulladj)
            End If
        End Sub

        ''' <summary>
        ''' items itself must not be Nothing. Its entries are appended in order, skipping Nothing.
        ''' </summary>
        Public Sub AddRange(ByVal items As MullAdjoiningCollection)
            For Each omulladj As MullAdjoining In items
                If Not IsNothing(omulladj) Then Add(omulladj)
            Next
        End Sub

        Default Public Overridable ReadOnly Property Item(ByVal index As Integer) As MullAdjoining
            Get
                ' The index goes straight to the underlying list, so an out-of-range index raises
                ' there.
                Return CType(List(index), MullAdjoining)
            End Get
        End Property
        Public Property MullsInList() As MullList
            Get
                Return m_alMulls
            End Get
            Set(ByVal Value As MullList)
                m_alMulls = Value
            End Set
        End Property
    End Class
#End Region

    ''' <summary>
    ''' Collection class for containing SUBMULLGROUP classess
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SubMullGroupCollection
        Inherits CollectionBase
        ''' <summary>
        ''' Typed list of SubMullGroup. Nothing is skipped, so group scans in BuildSubMullGroups can
        ''' read WIDs on every entry.
        ''' </summary>
        Public Sub Add(ByVal aSubMullGroup As SubMullGroup)
            If Not IsNothing(aSubMullGroup) Then
                List.Add(aSubMullGroup)
            End If

        End Sub
        Default Public Overridable ReadOnly Property Item(ByVal index As Integer) As SubMullGroup
            Get
                Return CType(List(index), SubMullGroup)
            End Get
        End Property

    End Class

#Region "SUBMULLGROUPPARENT and CHILD class"
    ''' <summary>
    ''' class that holds a structure of sub grous, idealy based on a WG and Mulltype
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SubMullGroupParent

        ''' <summary>
        ''' Filled by BuildSubMullGroups. Groups are appended, merged or removed by index during the
        ''' build.
        ''' </summary>
        Private m_alMullGroups As SubMullGroupCollection
        Private m_alWindowList As WindowList
        ''' <summary>
        ''' Records mulls as they are processed: every mull when CombineOnType is False, but only
        ''' target-type mulls when it is True.
        ''' </summary>
        Private m_alMullList As MullList


        Private m_alMullAdjCol As MullAdjoiningCollection
        Private m_eSubGroupType As MullTypes

        Private m_oWG As AWindowGroup


        ''' <summary>
        ''' Chooses between the two grouping modes in BuildSubMullGroups.
        ''' </summary>
        Private m_bCombineOnType As Boolean

        Public Property SubMullGroups() As SubMullGroupCollection
            Get
                Return m_alMullGroups
            End Get
            Set(ByVal Value As SubMullGroupCollection)
                m_alMullGroups = Value
            End Set
        End Property

        Public Property WIDList() As WindowList
            Get
                Return m_alWindowList
            End Get
            Set(ByVal Value As WindowList)
                m_alWindowList = Value
            End Set
        End Property

        Public Property Mulls() As MullList
            Get
                Return m_alMullList
            End Get
            Set(ByVal Value As MullList)
                m_alMullList = Value
            End Set
        End Property

        Public Property SubGroupType() As MullTypes
            Get
                Return m_eSubGroupType
            End Get
            Set(ByVal Value As MullTypes)
                m_eSubGroupType = Value
            End Set
        End Property

        Public Property CombineOnType() As Boolean
            Get
                Return m_bCombineOnType
            End Get
            Set(ByVal Value As Boolean)
                m_bCombineOnType = Value
            End Set
        End Property

        Public Property MullAdjoins() As MullAdjoiningCollection
            Get
                Return m_alMullAdjCol
            End Get
            Set(ByVal Value As MullAdjoiningCollection)
                m_alMullAdjCol = Value
            End Set
        End Property


        ''' <summary>
        ''' Builds from a new empty window group and an empty collection, so no sub-groups are
        ''' created.
        ''' </summary>
        Public Sub New()
            Initialize(New WindowGroup, New MullAdjoiningCollection, MullTypes.TerminatingMulls, True)

        End Sub

        ''' <summary>
        ''' CombineOnType defaults to True.
        ''' </summary>
        Public Sub New(ByVal owg As AWindowGroup, ByVal oMullAdj As MullAdjoiningCollection, ByVal SubMullType As MullTypes)
            Initialize(owg, oMullAdj, SubMullType, True)
        End Sub

        Public Sub New(ByVal owg As AWindowGroup, ByVal oMullAdj As MullAdjoiningCollection, ByVal SubMullType As MullTypes, ByVal bCombineOnType As Boolean)
            Initialize(owg, oMullAdj, SubMullType, bCombineOnType)
        End Sub

        Private Sub Initialize(ByVal oWG As AWindowGroup, ByVal oMullAdjs As MullAdjoiningCollection, ByVal subMullType As MullTypes, ByVal bCombineOntype As Boolean)
            m_oWG = oWG
            m_alMullAdjCol = oMullAdjs
            m_eSubGroupType = subMullType
            m_bCombineOnType = bCombineOntype
            m_alMullList = New MullList
            m_alMullGroups = New SubMullGroupCollection
            ' The adjacency collection must not be Nothing. An empty one leaves SubMullGroups
            ' empty without building.
            If m_alMullAdjCol.Count > 0 Then BuildSubMullGroups()
        End Sub
        ''' <summary>
        ''' Builds up the list of sub groups (sorted by window)
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub BuildSubMullGroups()
            Dim alNewOrExistingGroupKeys As Hashtable = New Hashtable
            ' Adjoinings are processed in collection order. Each step reads the groups made so
            ' far, so the order decides the final grouping.
            For Each omulladj As MullAdjoining In m_alMullAdjCol
                Dim bCreated As Boolean = False
                Dim omullgroup As SubMullGroup
                Dim oMull As Mull = omulladj.Mull
                ' False mode: target-type mulls give one group per window, and other mulls merge
                ' the groups their windows share. True mode: target-type mulls pool their windows
                ' into one group, and other mulls give one group per window.
                If m_bCombineOnType = False Then

                    Select Case oMull.MullType
                        ' Matches mulls whose type equals the parent's SubGroupType.
                        Case m_eSubGroupType
                            omullgroup = Nothing
                            m_alMullList.Add(oMull)
                            ' Each adjoining window not already in any group gets its own group
                            ' holding just that window and this mull. Windows already grouped are
                            ' skipped.
                            If m_alMullGroups.Count > 0 Then
                                For Each oWindow As AWindow In omulladj.AdjoingWindows
                                    bCreated = True
                                    'if the window has already been incorporated into other subgroups,don't create a group for it;
                                    For Each osmg As SubMullGroup In m_alMullGroups
                                        If osmg.WIDs.Contains(oWindow) Then bCreated = False
                                    Next
                                    If bCreated Then
                                        omullgroup = New SubMullGroup
                                        omullgroup.AddWindow(oWindow)
                                        omullgroup.AddMull(oMull)
                                        If bCreated Then m_alMullGroups.Add(omullgroup)
                                    End If
                                Next
                            Else
                                ' With no groups yet there is nothing to check, so every adjoining
                                ' window gets its own group.
                                For Each oWindow As AWindow In omulladj.AdjoingWindows
                                    bCreated = True
                                    If bCreated Then
                                        omullgroup = New SubMullGroup
                                        omullgroup.AddMull(oMull)
                                        omullgroup.AddWindow(oWindow)
                                        If bCreated Then m_alMullGroups.Add(omullgroup)
                                    End If
                                Next
                            End If


                        ' Mulls of any other type join the windows they touch. Groups of the
                        ' target type are ignored here, so a window can also sit in a merged
                        ' group.
                        Case Else
                            Dim OtherMullGroups As New Dictionary(Of Integer, SubMullGroup)

                            Dim alSelectedKeys As ArrayList = New ArrayList
                            omullgroup = Nothing
                            m_alMullList.Add(oMull)
                            'check for all other matching subgroups
                            'if none then loop thru again and create a new one;
                            If m_alMullGroups.Count > 0 Then
                                ' For each adjoining window, the first not-yet-recorded non-target
                                ' group holding it is stored under its index. ictr counts
                                ' positions in m_alMullGroups, and the list is not changed during
                                ' this scan.
                                For Each oWindow As AWindow In omulladj.AdjoingWindows
                                    Dim ictr As Integer = 0
                                    For Each omullgroupT As SubMullGroup In m_alMullGroups
                                        If omullgroupT.WIDs.Contains(oWindow) AndAlso Not omullgroupT.SubGroupType = m_eSubGroupType Then
                                            omullgroup = omullgroupT
                                            If Not OtherMullGroups.ContainsKey(ictr) Then
                                                OtherMullGroups.Add(ictr, omullgroupT)
                                                Exit For
                                            End If

                                        End If
                                        ictr = ictr + 1
                                    Next

                                Next
                            End If
                            ' With two or more groups touched, their windows and mulls are copied
                            ' into one new group. For example, groups at indices 0 and 2 become
                            ' one group, and this mull's windows are added to it.
                            If OtherMullGroups.Count > 1 Then
                                omullgroup = New SubMullGroup

                                bCreated = True

                                For Each iKey As Integer In OtherMullGroups.Keys
                                    Dim omullgroupT As SubMullGroup = OtherMullGroups.Item(iKey)
                                    For Each oWindow As AWindow In omullgroupT.WIDs
                                        omullgroup.AddWindow(oWindow)
                                    Next
                                    For Each oMUllT As Mull In omullgroupT.Mulls
                                        omullgroup.AddMull(oMUllT)
                                    Next
                                    alSelectedKeys.Add(iKey)
                                Next

                                ' The keys are sorted and removed from the highest down, so
                                ' removing index 2 before index 0 keeps the remaining indices
                                ' valid.
                                alSelectedKeys.Sort()
                                For i As Integer = alSelectedKeys.Count - 1 To 0 Step -1
                                    m_alMullGroups.RemoveAt(CInt(alSelectedKeys.Item(i)))
                                Next
                            End If
                            ' With no matching group, a new one is made. With exactly one match,
                            ' that existing group is extended in place and not re-added.
                            If IsNothing(omullgroup) Then omullgroup = New SubMullGroup : bCreated = True

                            For Each oWindow As AWindow In omulladj.AdjoingWindows
                                omullgroup.AddWindow(oWindow)
                            Next

                            omullgroup.AddMull(oMull)
                            ' Only a new or merged group is appended. An extended group is already
                            ' in the list.
                            If bCreated Then m_alMullGroups.Add(omullgroup)

                    End Select

                Else 'For MulledGroups

                    Select Case oMull.MullType
                        ' In True mode, target-type mulls pool their windows into a group of the
                        ' target type that already holds one of them, or into a new group.
                        Case m_eSubGroupType
                            omullgroup = Nothing
                            m_alMullList.Add(oMull)
                            ' The last matching group found across all windows is used. Other
                            ' target groups the windows belong to are not merged here.
                            If m_alMullGroups.Count > 0 Then
                                For Each oWindow As AWindow In omulladj.AdjoingWindows
                                    For Each omullgroupT As SubMullGroup In m_alMullGroups
                                        If omullgroupT.WIDs.Contains(oWindow) AndAlso omullgroupT.SubGroupType = m_eSubGroupType Then
                                            omullgroup = omullgroupT
                                            Exit For
                                        End If
                                    Next
                                Next
                            End If
                            If IsNothing(omullgroup) Then omullgroup = New SubMullGroup : bCreated = True
                            For Each oWindow As AWindow In omulladj.AdjoingWindows
                                omullgroup.AddWindow(oWindow)
                            Next
                            omullgroup.AddMull(oMull)
                            If bCreated Then m_alMullGroups.Add(omullgroup)

                        ' Each adjoining window not already in any group gets its own group with
                        ' this mull. Windows that are already grouped are left where they are.
                        Case Else
                            If Not IsNothing(omulladj.AdjoingWindows) Then
                                If m_alMullGroups.Count > 0 Then
                                    For Each oWindow As AWindow In omulladj.AdjoingWindows
                                        bCreated = True
                                        Dim omg As New SubMullGroup
                                        For Each oMullGroupT As SubMullGroup In m_alMullGroups

                                            If oMullGroupT.WIDs.Contains(oWindow) Then bCreated = False
                                        Next

                                        If bCreated Then
                                            omg.AddWindow(oWindow)
                                            omg.AddMull(oMull)
                                            m_alMullGroups.Add(omg)
                                        End If
                                    Next
                                Else
                                    For Each oWindow As AWindow In omulladj.AdjoingWindows
                                        Dim omg As New SubMullGroup
                                        omg.AddWindow(oWindow)
                                        bCreated = True
                                        omg.AddMull(oMull)
                                        If bCreated Then m_alMullGroups.Add(omg)
                                    Next
                                End If
                            End If
                    End Select
                End If
            Next
        End Sub

        ''' <summary>
        ''' Same insert-or-overwrite rule as the MullAdjoining helper. A Nothing key is ignored.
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
        ''' Returns Nothing for a Nothing bag or a missing key.
        ''' </summary>
        Private Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
            Dim oPropertyToGet As Object = Nothing
            If Not IsNothing(APropertyBag) Then
                oPropertyToGet = APropertyBag.Item(FindKey)
            End If
            Return oPropertyToGet
        End Function
    End Class

    ''' <summary>
    ''' Child level class for SUBMULLGROUPS; (has mulllist and windowlist)
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SubMullGroup
        ''' <summary>
        ''' A set of windows joined by mulls, with the mulls that joined them. Windows and mulls are
        ''' kept unique by the Add methods.
        ''' </summary>
        Private m_WIDList As WindowList
        Private m_MullList As MullList
        Private m_GroupType As MullTypes

        Public Property WIDs() As WindowList
            Get
                Return m_WIDList
            End Get
            Set(ByVal Value As WindowList)
                m_WIDList = Value
            End Set
        End Property
        Public Property Mulls() As MullList
            Get
                Return m_MullList
            End Get
            Set(ByVal Value As MullList)
                m_MullList = Value
            End Set
        End Property

        ''' <summary>
        ''' Set by AddMull to the type of the most recently added mull, so a merged group takes the
        ''' type of its last mull.
        ''' </summary>
        Public Property SubGroupType() As MullTypes
            Get
                Return m_GroupType
            End Get
            Set(ByVal Value As MullTypes)
                m_GroupType = Value
            End Set
        End Property
        Private m_hWIDHash As Hashtable
        Private m_hMullHash As Hashtable

        Public Sub New()
            m_hMullHash = New Hashtable
            m_hWIDHash = New Hashtable
            m_MullList = New MullList
            m_WIDList = New WindowList

        End Sub


        ''' <summary>
        ''' Duplicates are skipped by Contains. The group type is then taken from Key even when Key
        ''' was already present.
        ''' </summary>
        Public Sub AddMull(ByVal Key As Mull)
            If Not IsNothing(Key) Then
                If Not m_MullList.Contains(Key) Then
                    m_MullList.Add(Key)
                End If
            End If
            m_GroupType = Key.MullType
        End Sub
        ''' <summary>
        ''' Nothing and windows already in the list are ignored, so a window appears at most once
        ''' per group.
        ''' </summary>
        Public Sub AddWindow(ByVal Key As AWindow)
            If Not IsNothing(Key) Then
                If m_WIDList.Contains(Key) Then
                    Exit Sub
                Else
                    m_WIDList.Add(Key)
                End If
            End If
        End Sub

    End Class
#End Region

End Class
