Imports WeltaRia.CommonLibrary
Imports WeltaRia.CommonLibrary.SharedLibrary.ClassLibrary

Public Class VectorComponent
    ' This class describes an X and a Y component.  This can be used to describe an points relationship to
    ' another point, or to describe its offset from that point (3 paths)
#Region "Class Data"
    Dim dXComponent As Double = 0
    Dim dYComponent As Double = 0
    Dim m_MagnitudeSet As Boolean = False
    Dim m_DirectionSet As Boolean = False
    Dim m_dMagnitude As Double = 0      'distance from (0, 0).  Never negative.
    Dim m_dDirection As Double = 0      'Angle in radians from the Open-Go X axis.  Counter-clockwise is positive
#End Region
#Region "Construction"
    Public Sub New()
    End Sub
    Public Sub New(ByVal NewXComp As Double, ByVal NewYComp As Double)
        Me.New()
        XComponent = NewXComp
        YComponent = NewYComp
        m_MagnitudeSet = False
        m_DirectionSet = False
    End Sub
#End Region
#Region "Properties"
    Public Property XComponent As Double
        Get
            Return dXComponent
        End Get
        Set(ByVal Value As Double)
            ' Clearing the flags makes Magnitude and Direction recompute from the new
            ' components on next read.
            dXComponent = SharedLibrary.MathHelpers.FixAproximationError(Value)
            m_MagnitudeSet = False
            m_DirectionSet = False
        End Set
    End Property

    Public Property YComponent As Double
        Get
            Return dYComponent
        End Get
        Set(ByVal Value As Double)
            dYComponent = SharedLibrary.MathHelpers.FixAproximationError(Value)
            m_MagnitudeSet = False
            m_DirectionSet = False
        End Set
    End Property

    Public Property Magnitude As Double
        'Magnitude is always positive, starts at 0, and compares to (0,0).  can be used
        'for a certain distance from a point
        Get
            If Not m_MagnitudeSet Then
                m_dMagnitude = Math.Sqrt(dXComponent ^ 2 + dYComponent ^ 2)
                m_MagnitudeSet = True
            End If

            Return m_dMagnitude
        End Get
        Set(ByVal Value As Double)
            ' Setting the magnitude keeps the current direction: (3, 4) has magnitude 5, and
            ' setting 10 gives (6, 8).
            If Value <> Magnitude Then
                GenerateFromMagnitudeAndDirection(SharedLibrary.MathHelpers.FixAproximationError(Value), Direction)
            End If
        End Set
    End Property

    Public Property Direction As Double
        'Direction is -PI to + PI.  Only slope has meaning.
        '0 starts looking directly right.
        Get
            If Not m_DirectionSet Then
                m_dDirection = SharedLibrary.MathHelpers.GetVectorArcTan(New PointD(XComponent, YComponent))
                m_DirectionSet = True
            End If

            Return m_dDirection
        End Get
        Set(ByVal Value As Double)
            ' Setting the direction keeps the current magnitude and rotates the vector around
            ' (0, 0).
            If Value <> Direction Then
                GenerateFromMagnitudeAndDirection(Magnitude, SharedLibrary.MathHelpers.FixAproximationError(Value))
            End If
        End Set
    End Property

    Public ReadOnly Property AbsoluteDirection As Double
        'Direction is -PI to + PI.  This returns the direction as an angle from 0 up to 2 PI
        Get
            AbsoluteDirection = Direction

            ' The loops wrap any number of whole turns, so -PI / 2 becomes 3 * PI / 2 and 5 *
            ' PI becomes PI.
            If AbsoluteDirection < 0 Then
                Do
                    AbsoluteDirection += 2 * Math.PI
                Loop Until (AbsoluteDirection >= 0)
            ElseIf AbsoluteDirection >= (2 * Math.PI) Then
                Do
                    AbsoluteDirection -= 2 * Math.PI
                Loop Until (AbsoluteDirection < 2 * Math.PI)
            End If
        End Get
    End Property
#End Region
#Region "Methods"

    Public Sub GenerateFromMagnitudeAndDirection(ByVal SourceMagnitude As Double, ByVal SourceDirection As Double)
        XComponent = SourceMagnitude * Math.Cos(SourceDirection)
        YComponent = SourceMagnitude * Math.Sin(SourceDirection)
        ' The X and Y setters clear both cache flags, so the flags and cached values must be
        ' set after the components. The cache keeps the given values, not ones recomputed from
        ' the adjusted components, so the direction may lie outside -PI to PI.
        m_MagnitudeSet = True
        m_DirectionSet = True
        m_dMagnitude = SourceMagnitude
        m_dDirection = SourceDirection
    End Sub

    Public Sub GenerateFromStartPointEndPoint(ByVal StartPoint As PointD, ByVal EndPoint As PointD)
        ' The components run from start to end: start (1, 1) and end (4, 5) give (3, 4).
        XComponent = EndPoint.X - StartPoint.X
        YComponent = EndPoint.Y - StartPoint.Y
    End Sub

    Public Function GetDestinationPoint(ByVal SourcePoint As PointD) As PointD
        ' Offsetting (2, 2) by (3, 4) gives (5, 6).
        GetDestinationPoint = New PointD(SourcePoint.X + XComponent, SourcePoint.Y + YComponent)
    End Function
#End Region
End Class
