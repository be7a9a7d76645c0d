''' <summary>
''' Holds the panel settings shared by the stile-and-rail panel specifications: a prefit offset, a
''' numbered set of beading detail offsets, and the rule for how those offsets combine. The
''' constructor seeds all three from fixed defaults. Each setter raises PropertyChanged through the
''' base OnPropertyChanged. GetHighestBeadingDetailOffset reduces the numbered set to one
''' OffsetSettings according to BeadingDetailOffsettingType.
''' </summary>
Public MustInherit Class AStileAndRailPanelCalculationSpecification
    Inherits ACalculationSpecification

    Public Sub New(ByVal NewAssignedADP As AAdvacnedDrawingParametric)
        MyBase.New(NewAssignedADP)

        ' The shared DefaultPanelPrefitOffsets is read through Clone at construction time, so
        ' reassigning that public shared field changes what instances created afterwards start
        ' with.
        oPanelPrefitOffsets = DefaultPanelPrefitOffsets.Clone
        oBeadingDetailOffsettingType = BeadingDetailOffsettingTypes.SequentiallyFromPanel
        Dim oBeadingDetailOffset1 As New OffsetSettings(0.25, 0.25, 0.25, 0.25)
        Dim oBeadingDetailOffset2 As New OffsetSettings(0.5, 0.5, 0.5, 0.5)
        ' This assignment goes through the property setter, so PropertyChanged fires here too.
        ' Detail 1 gets 0.25 and detail 2 gets 0.5 on every side.
        BeadingDetailOffsets = New Dictionary(Of Integer, OffsetSettings)
        BeadingDetailOffsets.Add(1, oBeadingDetailOffset1)
        BeadingDetailOffsets.Add(2, oBeadingDetailOffset2)

    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()

    End Sub

#Region " Public Properties "

    Public Property PanelPrefitOffsets() As OffsetSettings
        Get
            Return oPanelPrefitOffsets
        End Get
        Set(ByVal Value As OffsetSettings)
            oPanelPrefitOffsets = Value
            OnPropertyChanged("PanelPrefitOffsets")
        End Set
    End Property


    Public Property BeadingDetailOffsets() As Dictionary(Of Integer, OffsetSettings)
        Get
            Return oBeadingDetailOffsets
        End Get
        Set(ByVal Value As Dictionary(Of Integer, OffsetSettings))
            oBeadingDetailOffsets = Value
            OnPropertyChanged("BeadingDetailOffsets")
        End Set
    End Property

    Public Property BeadingDetailOffsettingType() As BeadingDetailOffsettingTypes
        Get
            Return oBeadingDetailOffsettingType
        End Get
        Set(ByVal Value As BeadingDetailOffsettingTypes)
            oBeadingDetailOffsettingType = Value
            OnPropertyChanged("BeadingDetailOffsettingType")
        End Set
    End Property

    ''' <summary>
    ''' Both sequential types add up every detail side by side into a new object, so the defaults
    ''' give 0.25 + 0.5 = 0.75 per side. FromPanel and FromGlass return the stored settings under
    ''' the highest key, which is detail 2 (0.5) for the defaults, not the detail with the largest
    ''' offsets.
    ''' </summary>
    Public Function GetHighestBeadingDetailOffset() As OffsetSettings

        Select Case BeadingDetailOffsettingType
            Case BeadingDetailOffsettingTypes.SequentiallyFromGlass, BeadingDetailOffsettingTypes.SequentiallyFromPanel

                'return sum of all offset attributes
                Dim offsetSum As New OffsetSettings(0, 0, 0, 0)
                For Each oKvp As KeyValuePair(Of Integer, OffsetSettings) In BeadingDetailOffsets
                    offsetSum.LeftSideOffset += oKvp.Value.LeftSideOffset
                    offsetSum.RightSideOffset += oKvp.Value.RightSideOffset
                    offsetSum.TopOffset += oKvp.Value.TopOffset
                    offsetSum.BottomOffset += oKvp.Value.BottomOffset
                Next

                Return offsetSum

            ' With no beading details the key list is empty and Count - 1 is -1, so the index
            ' throws. The summing branch returns all zeros in that case.
            Case Else

                'create sorted list of beading detail offsets
                Dim offsetList As New List(Of Integer)
                For Each oKvp As KeyValuePair(Of Integer, OffsetSettings) In BeadingDetailOffsets
                    offsetList.Add(oKvp.Key)
                Next
                offsetList.Sort() 'sort ascending

                Return Me.BeadingDetailOffsets(offsetList(offsetList.Count - 1)) 'return offset settings of last beading detail

        End Select

    End Function

#End Region

#Region " Public Shared Properties "

    ''' <summary>
    ''' Public and mutable, and read by every constructor call.
    ''' </summary>
    Public Shared DefaultPanelPrefitOffsets As New OffsetSettings(0.125, 0.125, 0.125, 0.125)

    ''' <summary>
    ''' Starts empty. The constructor fills BeadingDetailOffsets with its own two entries instead.
    ''' </summary>
    Public Shared DefaultBeadingDetailOffsets As New Dictionary(Of Integer, OffsetSettings)

#End Region

#Region " Class Variables "

    'panel prefit offsets
    Private oPanelPrefitOffsets As OffsetSettings

    'Beading detail offsets
    Private oBeadingDetailOffsets As Dictionary(Of Integer, OffsetSettings)
    Private oBeadingDetailOffsettingType As BeadingDetailOffsettingTypes

#End Region

#Region "Class enumerations"

    'beading detail outer detail offset type
    Public Enum BeadingDetailOffsettingTypes
        ''' <summary>
        ''' FromPanel and FromGlass both take the highest-numbered detail in
        ''' GetHighestBeadingDetailOffset, while both Sequentially values sum all details.
        ''' </summary>
        FromPanel
        FromGlass
        SequentiallyFromPanel
        SequentiallyFromGlass
    End Enum

#End Region

End Class
