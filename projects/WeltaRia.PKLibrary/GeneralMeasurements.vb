''' <summary>
''' Holds a shape's size and position figures as independent Double properties: start and end
''' coordinates, width, height, short side, head length and three radii. Each property reads and
''' writes its own private field with no checks and no link to the others. Setting EndX therefore
''' leaves Width unchanged, and callers must keep related values consistent themselves.
''' </summary>
Public Class GeneralMeasurements

    '3.3.09 changed from Single to Double due to Polygrid
    Private dStartX As Double
    ''' <summary>
    ''' Fields start at 0 because no constructor sets them, so a measurement that was never set
    ''' reads as 0 rather than failing.
    ''' </summary>
    Private dStartY As Double
    Private dEndX As Double
    Private dEndY As Double
    Private dWidth As Double
    Private dHeight As Double
    Private dShortSide As Double
    Private dHeadLength As Double
    Private dRadius As Double
    Private dMinorRadius As Double
    Private dMajorRadius As Double

    ''' <summary>
    ''' Every accessor here and below is marked CLSCompliant(False). Values pass through unchanged,
    ''' so negative, NaN or infinite inputs are stored as given.
    ''' </summary>
    Public Property StartX() As Double
        <CLSCompliant(False)> Get
            Return dStartX
        End Get
        <CLSCompliant(False)> Set(ByVal Value As Double)
            dStartX = Value
        End Set
    End Property
    Public Property StartY() As Double
        <CLSCompliant(False)> Get
            Return dStartY
        End Get
        <CLSCompliant(False)> Set(ByVal Value As Double)
            dStartY = Value
        End Set
    End Property
    Public Property EndX() As Double
        <CLSCompliant(False)> Get
            Return dEndX
        End Get
        <CLSCompliant(False)> Set(ByVal Value As Double)
            dEndX = Value
        End Set
    End Property
    Public Property EndY() As Double
        <CLSCompliant(False)> Get
            Return dEndY
        End Get
        <CLSCompliant(False)> Set(ByVal Value As Double)
            dEndY = Value
        End Set
    End Property

    ''' <summary>
    ''' Width and Height are stored, not derived: a start of (2, 3) and an end of (10, 7) do not
    ''' make Width 8 unless a caller assigns it.
    ''' </summary>
    Public Property Width() As Double
        <CLSCompliant(False)> Get
            Return dWidth
        End Get
        <CLSCompliant(False)> Set(ByVal Value As Double)
            dWidth = Value
        End Set
    End Property
    Public Property Height() As Double
        <CLSCompliant(False)> Get
            Return dHeight
        End Get
        <CLSCompliant(False)> Set(ByVal Value As Double)
            dHeight = Value
        End Set
    End Property
    Public Property ShortSide() As Double
        <CLSCompliant(False)> Get
            Return dShortSide
        End Get
        <CLSCompliant(False)> Set(ByVal Value As Double)
            dShortSide = Value
        End Set
    End Property
    Public Property HeadLength() As Double
        <CLSCompliant(False)> Get
            Return dHeadLength
        End Get
        <CLSCompliant(False)> Set(ByVal Value As Double)
            dHeadLength = Value
        End Set
    End Property

    '3.3.09
    'radius
    Public Property Radius() As Double
        <CLSCompliant(False)> Get
            Return dRadius
        End Get
        <CLSCompliant(False)> Set(ByVal Value As Double)
            dRadius = Value
        End Set
    End Property
    ''' <summary>
    ''' No rule ties MinorRadius to MajorRadius or Radius, so a minor value larger than the major
    ''' one is accepted.
    ''' </summary>
    Public Property MinorRadius() As Double
        <CLSCompliant(False)> Get
            Return dMinorRadius
        End Get
        <CLSCompliant(False)> Set(ByVal Value As Double)
            dMinorRadius = Value
        End Set
    End Property
    Public Property MajorRadius() As Double
        <CLSCompliant(False)> Get
            Return dMajorRadius
        End Get
        <CLSCompliant(False)> Set(ByVal Value As Double)
            dMajorRadius = Value
        End Set
    End Property

End Class
