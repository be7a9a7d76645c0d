''' <summary>
''' Stile whose width and depth are plain stored values, 0 by default, set through SetWidth and
''' SetDepth, which raise no property-change notice; Copy carries both values over from a source
''' stile.
''' </summary>
Public MustInherit Class AStandardMultiPanelDoorPanelStileHelper
    Inherits AMultiPanelDoorPanelStileHelper

#Region "Properties"
    Private fWidth As Single = 0
    Private fDepth As Single = 0
#End Region

#Region "Public Methods"
    Public Overrides Sub Copy(SourceObject As Object)
        MyBase.Copy(SourceObject)
        Dim SourceHelper As AStandardMultiPanelDoorPanelStileHelper = SourceObject
        If Not IsNothing(SourceHelper) Then
            Me.SetWidth(SourceHelper.Width)
            Me.SetDepth(SourceHelper.Depth)
        End If
    End Sub
    Public Overrides ReadOnly Property Width As Single
        Get
            Return fWidth
        End Get
    End Property

    Public Overrides ReadOnly Property Depth As Single
        Get
            Return fDepth
        End Get
    End Property

    Public Sub SetWidth(ByVal NewWidth As Single)
        fWidth = NewWidth
    End Sub

    Public Sub SetDepth(ByVal NewDepth As Single)
        fDepth = NewDepth
    End Sub

#End Region

End Class
