''' <summary>
''' Adds DLO offsets and a DLO offsetting type to the stile-and-rail panel settings. The base
''' constructor runs first, so the prefit and beading defaults exist before the DLO values are taken
''' from the shared defaults. Those defaults start at zero on every side with FromBeadingDetail.
''' </summary>
Public Class StileAndRailGlassPanelCalculationSpecifications
    Inherits AStileAndRailPanelCalculationSpecification

    Public Sub New(ByVal NewAssignedADP As AAdvacnedDrawingParametric)
        MyBase.New(NewAssignedADP)

        ' Both values come from public shared fields at construction, so changing those fields
        ' affects only instances created afterwards.
        oDLOOffsets = StileAndRailGlassPanelCalculationSpecifications.DefaultDLOOffset.Clone
        oDLOOffsettingType = StileAndRailGlassPanelCalculationSpecifications.DefaultDLOOffsettingType

    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()

    End Sub

#Region " Public Properties "

    Public Property DLOOffsets() As OffsetSettings
        Get
            Return oDLOOffsets
        End Get
        Set(ByVal Value As OffsetSettings)
            oDLOOffsets = Value
            OnPropertyChanged("DLOOffsets")
        End Set
    End Property

    Public Property DLOOffsettingType() As DLOOffsettingTypes
        Get
            Return oDLOOffsettingType
        End Get
        Set(ByVal Value As DLOOffsettingTypes)
            oDLOOffsettingType = Value
            OnPropertyChanged("DLOOffsettingType")
        End Set
    End Property

#End Region


#Region " Class Variables "

    'DLO offsets
    Private oDLOOffsets As OffsetSettings

    'DLO offsetting type
    Private oDLOOffsettingType As DLOOffsettingTypes

#End Region

#Region "Class enumerations"

    Public Enum DLOOffsettingTypes
        FromPanel
        FromGlass
        FromBeadingDetail
    End Enum

#End Region

#Region " Public Shared Properties "

    Public Shared DefaultDLOOffset As New OffsetSettings(0, 0, 0, 0)
    ''' <summary>
    ''' Public and mutable, and read by every constructor call.
    ''' </summary>
    Public Shared DefaultDLOOffsettingType As DLOOffsettingTypes = DLOOffsettingTypes.FromBeadingDetail

#End Region

End Class
