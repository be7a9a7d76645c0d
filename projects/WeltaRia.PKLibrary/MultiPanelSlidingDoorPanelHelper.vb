''' <summary>
''' Sliding-door panel that creates its two sliding stiles at construction, so the inherited Width
''' and Depth find both stiles set. The Shadows properties return the stiles and parent door as
''' sliding-door types, but only when the panel is accessed through this class.
''' </summary>
Public Class MultiPanelSlidingDoorPanelHelper
    Inherits AStandardMultiPanelDoorPanelHelper

    Public Sub New()
        Me.SetLeftStile(New MultiPanelSlidingDoorPanelStileHelper)
        Me.SetRightStile(New MultiPanelSlidingDoorPanelStileHelper)
    End Sub

    Public Shadows ReadOnly Property LeftStile As MultiPanelSlidingDoorPanelStileHelper
        Get
            Return MyBase.LeftStile
        End Get
    End Property

    Public Shadows ReadOnly Property RightStile As MultiPanelSlidingDoorPanelStileHelper
        Get
            Return MyBase.RightStile
        End Get
    End Property

    Public Shadows ReadOnly Property ParentDoor As MultiPanelSlidingDoorHelper
        Get
            Return MyBase.ParentDoor
        End Get
    End Property

    ''' <summary>
    ''' Adds an overload that accepts only a sliding door; the base overload stays reachable.
    ''' </summary>
    Protected Friend Overloads Sub SetParentDoor(SourceDoor As MultiPanelSlidingDoorHelper)
        MyBase.SetParentDoor(SourceDoor)
    End Sub

End Class
