''' <summary>
''' Sliding-door stile that takes its stored width and depth unchanged from its base.
''' </summary>
Public Class MultiPanelSlidingDoorPanelStileHelper
	Inherits AStandardMultiPanelDoorPanelStileHelper

End Class
