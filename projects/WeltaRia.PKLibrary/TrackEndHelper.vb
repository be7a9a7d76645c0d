''' <summary>
''' Track end with stored width and depth, 0 until SetWidth and SetDepth are called; Copy takes both
''' from another TrackEndHelper. It overrides the base members that throw, so reading Width or Depth
''' is valid here.
''' </summary>
Public Class TrackEndHelper
    Inherits AMultiPanelSlidingDoorTrackEndHelper

#Region "Properties"
    Private fWidth As Single = 0
    Private fDepth As Single = 0
#End Region

#Region "Public Methods"
    Public Overrides Sub Copy(SourceObject As Object)
        MyBase.Copy(SourceObject)
        Dim SourceHelper As TrackEndHelper = SourceObject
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

    ''' <summary>
    ''' Always reports TrackEnd, in place of the base default NotSpecified.
    ''' </summary>
    Public Overrides ReadOnly Property TrackEndType As TrackEndTypes
        Get
            Return TrackEndTypes.TrackEnd
        End Get

    End Property


    Public Sub SetWidth(ByVal SourceValue As Single)
        fWidth = SourceValue
    End Sub
    Public Sub SetDepth(ByVal SourceValue As Single)
        fDepth = SourceValue
    End Sub


#End Region

End Class
