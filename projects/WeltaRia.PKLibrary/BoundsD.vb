' Holds a rectangle as four Double edges, with an all-zero empty value, value equality and a
' readable text form.
Imports System.ComponentModel

Public Structure BoundsD
    Public Left As Double
    Public Right As Double
    Public Top As Double
    Public Bottom As Double
    ''' <summary>
    ''' Builds a new all-zero box on each read.
    ''' </summary>
    Public Shared ReadOnly Property Empty() As BoundsD
        Get
            Return New BoundsD(0, 0, 0, 0)
        End Get
    End Property

    Public Sub New(ByVal NewLeft As Double, ByVal NewRight As Double, ByVal NewTop As Double, ByVal NewBottom As Double)
        Left = NewLeft
        Right = NewRight
        Top = NewTop
        Bottom = NewBottom
    End Sub

    Public ReadOnly Property IsEmpty() As Boolean
        Get
            ' True only when all four edges are 0, so a zero-size box at (5, 5, 3, 3) does not
            ' count as empty.
            If Me = BoundsD.Empty Then Return True Else Return False
        End Get
    End Property

    Public Shared Operator =(ByVal Item1 As BoundsD, ByVal Item2 As BoundsD) As Boolean
        ' Compares through Equals rather than =, so NaN edges count as equal; Or evaluates all
        ' four comparisons.
        If Not Equals(Item1.Left, Item2.Left) Or Not Equals(Item1.Right, Item2.Right) Or Not Equals(Item1.Top, Item2.Top) Or Not Equals(Item1.Bottom, Item2.Bottom) Then
            Return False
        Else
            Return True
        End If
    End Operator
    Public Shared Operator <>(ByVal Item1 As BoundsD, ByVal Item2 As BoundsD) As Boolean
        If Item1 = Item2 Then Return False Else Return True
    End Operator

    ''' <summary>
    ''' Bounds (1, 2, 3, 4) prints as {L=1, R=2, T=3, B=4}, with each number in the current
    ''' culture's format.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim builder As New System.Text.StringBuilder
        builder.Append("{L=")
        builder.Append(Left.ToString)
        builder.Append(", R=")
        builder.Append(Right.ToString)
        builder.Append(", T=")
        builder.Append(Top.ToString)
        builder.Append(", B=")
        builder.Append(Bottom.ToString)
        builder.Append("}")
        Return builder.ToString
    End Function

End Structure
