''' <summary>
''' Keeps an ordered list of panels and, for each neighbouring pair, a connection that holds how far
''' the two overlap. Door width is the sum of the panel widths less every overlap, and door depth is
''' the sum, over each track, of the deepest panel on that track. Panels go in through AddPanel,
''' which keeps the connection list exactly one shorter than a non-empty panel list, and ClearPanels
''' empties both lists together. Panels and PanelOverlapOffsets hand out new arrays, so changing
''' those arrays leaves the lists alone, but the panel and connection objects inside are shared.
''' </summary>
Public MustInherit Class AStandardMultiPanelDoorHelper
    Inherits AMultiPanelDoorHelper

#Region "Properties"
    ''' <summary>
    ''' TrackCount is not range-checked here; GetPanelsOnTrack and the panels' SetTrackIndex use it
    ''' as the highest valid track number.
    ''' </summary>
    Private iTrackCount As Integer = 1 'set as integer to avoid setting meaningless fractional values
    Private oPanels As New List(Of AStandardMultiPanelDoorPanelHelper)
    Private oPanelOverlapOffsets As New List(Of PanelToPanelConnection)
#End Region


#Region "Public Methods"
    ''' <summary>
    ''' Only TrackCount is copied; panels and overlap connections stay as they are on this door.
    ''' </summary>
    Public Overrides Sub Copy(SourceObject As Object)
        MyBase.Copy(SourceObject)
        Dim SourceHelper As AStandardMultiPanelDoorHelper = SourceObject
        If Not IsNothing(SourceHelper) Then
            Me.TrackCount = SourceHelper.TrackCount
        End If
    End Sub

    Public Property TrackCount As Integer
        Get
            Return iTrackCount
        End Get
        Set(value As Integer)
            iTrackCount = value
            OnPropertyChanged("TrackCount")
        End Set
    End Property

    Public ReadOnly Property Panels As AStandardMultiPanelDoorPanelHelper()
        Get
            Return oPanels.ToArray
        End Get
    End Property

    Public ReadOnly Property PanelOverlapOffsets As PanelToPanelConnection()
        Get
            Return oPanelOverlapOffsets.ToArray
        End Get
    End Property

    ''' <summary>
    ''' Each panel after the first is linked to the panel added just before it, with an overlap of
    ''' 0; adding A, B, C gives connections A-B and B-C. The panel's parent door and track index are
    ''' not set here, and the same panel can be added twice.
    ''' </summary>
    Public Overridable Sub AddPanel(SourcePanel As AStandardMultiPanelDoorPanelHelper)
        oPanels.Add(SourcePanel)
        If oPanels.Count > 1 Then
            oPanelOverlapOffsets.Add(New PanelToPanelConnection(oPanels(oPanels.Count - 2), oPanels(oPanels.Count - 1)))
        End If
    End Sub

    Public Sub ClearPanels()
        oPanels.Clear()
        oPanelOverlapOffsets.Clear()
    End Sub

    Public Function GetPanelsOnTrack(TrackNumber As Integer) As AStandardMultiPanelDoorPanelHelper()
        Dim oReturnList As New List(Of AStandardMultiPanelDoorPanelHelper)
        ' Valid track numbers run from 1 to TrackCount; 0 or TrackCount+1 returns an empty array.
        ' A panel still at TrackIndex -1 never matches.
        If TrackNumber > 0 And TrackNumber <= Me.TrackCount Then
            For Each oPanel In Me.Panels
                If oPanel.TrackIndex = TrackNumber Then oReturnList.Add(oPanel)
            Next
        End If
        Return oReturnList.ToArray
    End Function

    ''' <summary>
    ''' With panels 1000 and 900 wide and an overlap of 50, the width is 1000+900-50 = 1850; with no
    ''' panels it is 0.
    ''' </summary>
    Public Overrides ReadOnly Property Width As Single
        Get
            Dim fReturnWidth As Single = 0
            For Each oPanel As AStandardMultiPanelDoorPanelHelper In Me.Panels
                fReturnWidth += oPanel.Width
            Next
            For Each oOffset As PanelToPanelConnection In Me.PanelOverlapOffsets
                fReturnWidth -= oOffset.PanelOverlapOffset
            Next
            Return fReturnWidth
        End Get
    End Property

    ''' <summary>
    ''' With TrackCount 2, panels 40 and 45 deep on track 1, and one panel 50 deep on track 2, the
    ''' depth is 45+50 = 95. An empty track adds 0, and a panel whose TrackIndex is outside 1 to
    ''' TrackCount adds nothing.
    ''' </summary>
    Public Overrides ReadOnly Property Depth As Single
        Get
            Dim fTotalDepth As Single = 0
            For iTrackCounter = 1 To Me.TrackCount
                Dim fDepthOnTrack As Single = 0
                For Each oPanel As AStandardMultiPanelDoorPanelHelper In Me.GetPanelsOnTrack(iTrackCounter)
                    If oPanel.Depth > fDepthOnTrack Then fDepthOnTrack = oPanel.Depth
                Next
                fTotalDepth += fDepthOnTrack
            Next
            Return fTotalDepth
        End Get
    End Property

#End Region

End Class
