''' <summary>
''' Models a pocket track end as six measurements plus an inside track end that the pocket owns.
''' Width and Depth are computed from the measurements on each read, so they keep no state of their
''' own. Copy runs the base copy first, then copies the measurements through their setters, then
''' copies the inside track end into the existing object.
''' </summary>
Public Class PocketEndHelper
	Inherits AMultiPanelSlidingDoorTrackEndHelper

#Region "Properties"
	''' <summary>
	''' All measurements start at zero, so a new pocket reports Width 0 and Depth 0 until they are
	''' set.
	''' </summary>
	Private fPocketWidth As Single = 0
	Private fHookStripWidth As Single = 0
	Private fHookStripOverlap As Single = 0
	Private fPocketDepth As Single = 0
	Private fInsideWallDepth As Single = 0
	Private fOutsideWallDepth As Single = 0
	''' <summary>
	''' Each pocket creates its own inside track end. Copy fills it in place, and the door's
	''' TrackDepth reads its depth instead of the pocket's.
	''' </summary>
	Private oInsideTrackEnd As New TrackEndHelper

#End Region


#Region "Public Methods"
	Public Overrides Sub Copy(SourceObject As Object)
		MyBase.Copy(SourceObject)
		' A Nothing source converts to Nothing and the block is skipped, leaving only what the
		' base copy did.
		Dim SourceHelper As PocketEndHelper = SourceObject
		If Not IsNothing(SourceHelper) Then
			' Assigning through the properties rather than the fields raises a change notification
			' for each copied measurement.
			Me.PocketWidth = SourceHelper.PocketWidth
			Me.HookStripWidth = SourceHelper.HookStripWidth
			Me.HookStripOverlap = SourceHelper.HookStripOverlap
			Me.PocketDepth = SourceHelper.PocketDepth
			Me.InsideWallDepth = SourceHelper.InsideWallDepth
			Me.OutsideWallDepth = SourceHelper.OutsideWallDepth
            ' Copied into this pocket's own track end, so the source's track end is never shared.
            Me.InsideTrackEnd.Copy(SourceHelper.InsideTrackEnd)
        End If
	End Sub

	Public Property PocketWidth As Single
		Get
			Return fPocketWidth
		End Get
		Set(value As Single)
			fPocketWidth = value
            OnPropertyChanged("PocketWidth")
        End Set
	End Property

	Public Property HookStripWidth As Single
		Get
			Return fHookStripWidth
		End Get
		Set(value As Single)
			fHookStripWidth = value
            OnPropertyChanged("HookStripWidth")
        End Set
	End Property

	Public Property HookStripOverlap As Single
		Get
			Return fHookStripOverlap
		End Get
		Set(value As Single)
			' Overlap is subtracted in Width, so a larger overlap shortens the end.
			fHookStripOverlap = value
            OnPropertyChanged("HookStripOverlap")
        End Set
	End Property

	Public Property PocketDepth As Single
		Get
			Return fPocketDepth
		End Get
		Set(value As Single)
			fPocketDepth = value
            OnPropertyChanged("PocketDepth")
        End Set
	End Property

	Public Property InsideWallDepth As Single
		Get
			Return fInsideWallDepth
		End Get
		Set(value As Single)
			fInsideWallDepth = value
            OnPropertyChanged("InsideWallDepth")
        End Set
	End Property

	Public Property OutsideWallDepth As Single
		Get
			Return fOutsideWallDepth
		End Get
		Set(value As Single)
			fOutsideWallDepth = value
            OnPropertyChanged("OutsideWallDepth")
        End Set
	End Property

	''' <summary>
	''' No setter, so the owned track end object is never replaced; callers change it through its
	''' own members.
	''' </summary>
	Public ReadOnly Property InsideTrackEnd As TrackEndHelper
		Get
			Return oInsideTrackEnd
		End Get
	End Property

	Public Overrides ReadOnly Property Width As Single
		Get
			' Example: pocket 40, hook strip 3 and overlap 1 give 40 + 3 - 1 = 42.
			Return Me.PocketWidth + Me.HookStripWidth - Me.HookStripOverlap
		End Get
	End Property

	Public Overrides ReadOnly Property Depth As Single
		Get
			' The pocket and both wall depths stack. Example: 4 + 0.5 + 0.5 = 5.
			Return Me.PocketDepth + Me.InsideWallDepth + Me.OutsideWallDepth
		End Get
	End Property

    Public Overrides ReadOnly Property TrackEndType As TrackEndTypes
        Get
            ' Fixed value: every pocket end reports the Pocket type whatever its measurements.
            Return TrackEndTypes.Pocket
        End Get

    End Property

#End Region

End Class
