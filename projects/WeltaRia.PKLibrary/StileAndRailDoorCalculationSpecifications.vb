''' <summary>
''' Holds door-frame settings beside the base drawing type: frame-to-inside-frame offsets,
''' frame-to-slab offsets and an array of interlock widths. Each setter stores the value and raises
''' PropertyChanged under the property's own name.
''' </summary>
Public Class StileAndRailDoorCalculationSpecifications
    Inherits ACalculationSpecification


    Public Sub New(ByVal NewAssignedADP As AAdvacnedDrawingParametric)
        MyBase.New(NewAssignedADP)

    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()

    End Sub

#Region " Public Properties "

    ''' <summary>
    ''' Exposed as Object but stored as OffsetSettings, so the setter's CType throws
    ''' InvalidCastException for any other type, while Nothing is accepted.
    ''' </summary>
    Public Property FrameToInsideFrameOffsets() As Object
        Get
            Return oFrameToInsideFrameOffsets
        End Get
        Set(ByVal Value As Object)
            oFrameToInsideFrameOffsets = CType(Value, OffsetSettings)
            OnPropertyChanged("FrameToInsideFrameOffsets")
        End Set
    End Property

    Public Property FrameToSlabOffsets() As OffsetSettings
        Get
            Return oFrameToSlabOffsets
        End Get
        Set(ByVal Value As OffsetSettings)
            oFrameToSlabOffsets = Value
            OnPropertyChanged("FrameToSlabOffsets")
        End Set
    End Property

    Public Property InterlockWidths() As Double()
        Get
            Return oInterlockWidths
        End Get
        Set(ByVal Value As Double())
            oInterlockWidths = Value
            OnPropertyChanged("InterlockWidths")
        End Set
    End Property


#End Region

#Region " Class Variables "

    ''' <summary>
    ''' Defaults are 0.5 per side to the inside frame and 0.75 per side to the slab.
    ''' </summary>
    Private oFrameToInsideFrameOffsets As New OffsetSettings(0.5, 0.5, 0.5, 0.5)
    Private oFrameToSlabOffsets As New OffsetSettings(0.75, 0.75, 0.75, 0.75)
    ''' <summary>
    ''' Stays Nothing until InterlockWidths is set, and the setter keeps the caller's array
    ''' reference.
    ''' </summary>
    Private oInterlockWidths() As Double

#End Region

End Class
