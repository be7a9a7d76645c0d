''' <summary>
''' Describes one panel as a left stile, glass and a right stile, with DLO offsets taken off the
''' width, a track number and a reference to its parent door. Width adds both stile widths and the
''' glass width, then subtracts both DLO offsets. Depth is the deeper of the two stiles. Subclasses
''' attach the stiles through SetLeftStile and SetRightStile. The parent door must be set before
''' SetTrackIndex, because the track number is checked against that door's TrackCount.
''' </summary>
Public MustInherit Class AStandardMultiPanelDoorPanelHelper
	Inherits AMultiPanelDoorPanelHelper

#Region "Properties"
	Private oLeftStile As AStandardMultiPanelDoorPanelStileHelper = Nothing
	Private oRightStile As AStandardMultiPanelDoorPanelStileHelper = Nothing
	Private fLeftStileDLOOffset As Single = 0
	Private fRightStileDLOOffset As Single = 0
	Private fGlassWidth As Single = 0
	''' <summary>
	''' -1 means no track assigned, so GetPanelsOnTrack never returns this panel until SetTrackIndex
	''' succeeds.
	''' </summary>
	Private iTrackIndex As Integer = -1
	Private oParentDoor As AStandardMultiPanelDoorHelper = Nothing

#End Region


#Region "Public Methods"

	''' <summary>
	''' Stile values are copied into this panel's own stiles, and only when both panels have them.
	''' The parent door is set before the track index so that SetTrackIndex can check the index
	''' against it.
	''' </summary>
	Public Overrides Sub Copy(SourceObject As Object)
		MyBase.Copy(SourceObject)
		Dim SourceHelper As AStandardMultiPanelDoorPanelHelper = SourceObject
		If Not IsNothing(SourceHelper) Then
            If Not IsNothing(Me.LeftStile) And Not IsNothing(SourceHelper.LeftStile) Then
                Me.LeftStile.Copy(SourceHelper.LeftStile)
            End If
            If Not IsNothing(Me.RightStile) And Not IsNothing(SourceHelper.RightStile) Then
                Me.RightStile.Copy(SourceHelper.RightStile)
            End If
            Me.LeftStileDLOOffset = SourceHelper.LeftStileDLOOffset
			Me.RightStileDLOOffset = SourceHelper.RightStileDLOOffset
			Me.GlassWidth = SourceHelper.GlassWidth
			Me.SetParentDoor(SourceHelper.ParentDoor)
			Me.SetTrackIndex(SourceHelper.TrackIndex)
		End If
	End Sub

	Public ReadOnly Property LeftStile As AStandardMultiPanelDoorPanelStileHelper
		Get
			Return oLeftStile
		End Get
	End Property

	Public ReadOnly Property RightStile As AStandardMultiPanelDoorPanelStileHelper
		Get
			Return oRightStile
		End Get
	End Property

	Public Property LeftStileDLOOffset As Single
		Get
			Return fLeftStileDLOOffset
		End Get
		Set(value As Single)
			fLeftStileDLOOffset = value
			OnPropertyChanged("LeftStileDLOOffset")
		End Set
	End Property

	Public Property RightStileDLOOffset As Single
		Get
			Return fRightStileDLOOffset
		End Get
		Set(value As Single)
			fRightStileDLOOffset = value
			OnPropertyChanged("RightStileDLOOffset")
		End Set
	End Property

	Public Property GlassWidth As Single
		Get
			Return fGlassWidth
		End Get
		Set(value As Single)
			fGlassWidth = value
			OnPropertyChanged("GlassWidth")
		End Set
	End Property

	Public ReadOnly Property TrackIndex As Integer
		Get
			Return iTrackIndex
		End Get
	End Property

	Public ReadOnly Property ParentDoor As AStandardMultiPanelDoorHelper
		Get
			Return oParentDoor
		End Get
	End Property

	''' <summary>
	''' An index is ignored, with the old value kept, when there is no parent door or the index is
	''' outside 1 to TrackCount; with TrackCount 2, SetTrackIndex(3) does nothing.
	''' </summary>
	Public Sub SetTrackIndex(NewIndex As Integer)
		If Not IsNothing(Me.ParentDoor) Then
			If NewIndex > 0 And NewIndex <= Me.ParentDoor.TrackCount Then iTrackIndex = NewIndex
		End If
    End Sub

    Protected Friend Sub SetParentDoor(SourceDoor As AStandardMultiPanelDoorHelper)
        Me.oParentDoor = SourceDoor
    End Sub

    Protected Friend Sub SetLeftStile(SourceStile As AStandardMultiPanelDoorPanelStileHelper)
        Me.oLeftStile = SourceStile
    End Sub

    Protected Friend Sub SetRightStile(SourceStile As AStandardMultiPanelDoorPanelStileHelper)
        Me.oRightStile = SourceStile
    End Sub

    ''' <summary>
    ''' Both stiles must be set. Stiles 50 wide each, glass 800 and DLO offsets of 10 each give
    ''' 50+50+800-10-10 = 880.
    ''' </summary>
    Public Overrides ReadOnly Property Width As Single
        Get
            Return Me.LeftStile.Width + Me.RightStile.Width + Me.GlassWidth - Me.LeftStileDLOOffset - Me.RightStileDLOOffset
        End Get
    End Property

    Public Overrides ReadOnly Property Depth As Single
        Get
            Dim DepthHelper As Single
            ' When the depths are equal, the right stile's depth is used, which is the same value.
            If Me.LeftStile.Depth > Me.RightStile.Depth Then
                DepthHelper = Me.LeftStile.Depth
            Else
                DepthHelper = Me.RightStile.Depth
            End If
            Return DepthHelper
        End Get
    End Property

#End Region


End Class
