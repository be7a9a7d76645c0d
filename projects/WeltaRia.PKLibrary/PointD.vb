' Represents a point with Double coordinates. It converts from and to System.Drawing points and
' supports addition, subtraction and equality, with NaN in both coordinates marking the empty
' point.
Imports System.Drawing
Imports System.ComponentModel
Imports System.Text
Imports System.Math

Public Structure PointD
    Public X As Double
    Public Y As Double
    Public Shared ReadOnly Property Empty() As PointD
        Get
            Return New PointD(Double.NaN, Double.NaN)
        End Get
    End Property

    Public Sub New(ByVal NewX As Double, ByVal NewY As Double)
        X = NewX
        Y = NewY
    End Sub
    Public Sub New(ByVal SourcePoint As PointF)
        X = SourcePoint.X
        Y = SourcePoint.Y
    End Sub
    Public Sub New(ByVal SourcePoint As Point)
        X = SourcePoint.X
        Y = SourcePoint.Y
    End Sub

    Public ReadOnly Property IsEmpty() As Boolean
        Get
            ' Works because = compares through Equals, for which NaN equals NaN; a plain X =
            ' Double.NaN test is always false.
            If Me = PointD.Empty Then Return True Else Return False
        End Get
    End Property

    Public Function GeneratePoint() As Point
        ' Math.Round rounds halves to even, so (2.5, 3.5) becomes (2, 4).
        Return New Point(Round(X), Round(Y))
    End Function
    Public Function GeneratePointF() As PointF
        ' Narrows to Single, so digits beyond Single precision are lost.
        Return New PointF(X, Y)
    End Function

    Public Shared Operator +(ByVal Item1 As PointD, ByVal Item2 As PointD) As PointD
        ' Starting from Empty does no harm because both fields are overwritten. A NaN input gives
        ' NaN in the result.
        Dim newPoint As PointD = PointD.Empty
        newPoint.X = Item1.X + Item2.X
        newPoint.Y = Item1.Y + Item2.Y
        Return newPoint
    End Operator
    Public Shared Operator -(ByVal Item1 As PointD, ByVal Item2 As PointD) As PointD
        Dim newPoint As PointD = PointD.Empty
        newPoint.X = Item1.X - Item2.X
        newPoint.Y = Item1.Y - Item2.Y
        Return newPoint
    End Operator
    Public Shared Operator =(ByVal Item1 As PointD, ByVal Item2 As PointD) As Boolean
        ' Compares through Equals rather than =, so NaN coordinates count as equal.
        If Not Equals(Item1.X, Item2.X) Or Not Equals(Item1.Y, Item2.Y) Then Return False Else Return True
    End Operator
    Public Shared Operator <>(ByVal Item1 As PointD, ByVal Item2 As PointD) As Boolean
        If Item1 = Item2 Then Return False Else Return True
    End Operator

    Public Overrides Function ToString() As String
        Dim builder As New StringBuilder
        builder.Append("{X=")
        builder.Append(X.ToString)
        builder.Append(", Y=")
        builder.Append(Y.ToString)
        builder.Append("}")
        Return builder.ToString
    End Function

End Structure
