''' <summary>
''' Wood panel settings; adds numbered raised-panel offsets.
''' </summary>
Public Class StileAndRailWoodPanelCalculationSpecifications
    Inherits AStileAndRailPanelCalculationSpecification

    Public Sub New(ByVal NewAssignedADP As AAdvacnedDrawingParametric)
        MyBase.New(NewAssignedADP)

        ' Starts with no raised-panel levels, unlike the two default beading levels.
        oRaisedPanelOffsets = New Dictionary(Of Integer, OffsetSettings)
        ' The default is SequentiallyFromPanel rather than FromPanel, which the field would hold
        ' as the enum's zero value without this assignment.
        oRaisedPanelOffsettingType = RaisedPanelOffsettingTypes.SequentiallyFromPanel

    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()

    End Sub


#Region " Public Properties "

    ''' <summary>
    ''' The getter hands out the live dictionary, so adding or removing levels through it raises no
    ''' PropertyChanged; only assigning a new dictionary notifies listeners.
    ''' </summary>
    Public Property RaisedPanelOffsets() As Dictionary(Of Integer, OffsetSettings)
        Get
            Return oRaisedPanelOffsets
        End Get
        Set(ByVal Value As Dictionary(Of Integer, OffsetSettings))
            oRaisedPanelOffsets = Value
            OnPropertyChanged("RaisedPanelOffsets")
        End Set
    End Property

    Public Property RaisedPanelOffsettingType() As RaisedPanelOffsettingTypes
        Get
            Return oRaisedPanelOffsettingType
        End Get
        Set(ByVal Value As RaisedPanelOffsettingTypes)
            oRaisedPanelOffsettingType = Value
            OnPropertyChanged("RaisedPanelOffsettingType")
        End Set
    End Property


#End Region

#Region " Class Variables "

    Private oRaisedPanelOffsets As Dictionary(Of Integer, OffsetSettings)
    Private oRaisedPanelOffsettingType As RaisedPanelOffsettingTypes

#End Region

#Region "Class enumerations"

    ''' <summary>
    ''' Members take values 0 to 4 in declaration order, so FromPanel is 0 and SequentiallyFromPanel
    ''' is 2; reordering them changes stored numeric values.
    ''' </summary>
    Public Enum RaisedPanelOffsettingTypes
        FromPanel
        FromGlass
        SequentiallyFromPanel
        SequentiallyFromGlass
        FromPanelAndBeadingDetail
    End Enum

#End Region
End Class
