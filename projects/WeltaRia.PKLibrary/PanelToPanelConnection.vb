''' <summary>
''' Links two neighbouring panels and holds how much they overlap; the door subtracts each overlap
''' from the total of its panel widths.
''' </summary>
Public Class PanelToPanelConnection
    Private oLeftPanel As AStandardMultiPanelDoorPanelHelper = Nothing
    Private oRightPanel As AStandardMultiPanelDoorPanelHelper = Nothing
    Private fPanelOverlapOffset As Single = 0

    Public Sub New(SourceLeftPanel As AStandardMultiPanelDoorPanelHelper, SourceRightPanel As AStandardMultiPanelDoorPanelHelper)
        Me.oLeftPanel = SourceLeftPanel
        Me.oRightPanel = SourceRightPanel
    End Sub

    Public ReadOnly Property LeftPanel As AStandardMultiPanelDoorPanelHelper
        Get
            Return oLeftPanel
        End Get
    End Property

    Public ReadOnly Property RightPanel As AStandardMultiPanelDoorPanelHelper
        Get
            Return oRightPanel
        End Get
    End Property

    ''' <summary>
    ''' Starts at 0, so new connections take nothing off the width until it is set; setting it
    ''' raises no property-change notice.
    ''' </summary>
    Public Property PanelOverlapOffset As Single
        Get
            Return fPanelOverlapOffset
        End Get
        Set(value As Single)
            fPanelOverlapOffset = value
        End Set
    End Property

End Class
