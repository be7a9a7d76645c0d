''' <summary>
''' Base for track-end helpers, declared without MustInherit, so it can be created directly; Width
''' and Depth throw until overridden, and TrackEndType reports NotSpecified.
''' </summary>
Public Class AMultiPanelSlidingDoorTrackEndHelper
	Inherits AProductTypeHelper

    Public Overridable ReadOnly Property Width As Single
        Get
            Throw New NotImplementedException
        End Get
    End Property

    Public Overridable ReadOnly Property Depth As Single
        Get
            Throw New NotImplementedException
        End Get
    End Property

	Public Overridable ReadOnly Property TrackEndType As TrackEndTypes
		Get
			Return TrackEndTypes.NotSpecified
		End Get
	End Property

End Class
