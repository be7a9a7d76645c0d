''' <summary>
''' Row and column pair. Empty uses -1 for both. Equality compares both fields, so Empty matches
''' only (-1, -1).
''' </summary>
Public Structure ADPGridPosition
    Public Shared ReadOnly Empty As New ADPGridPosition(-1, -1)
    ''' <summary>
    ''' Fields declared with Dim inside a structure are public, so callers can read and set Row and
    ''' Column directly.
    ''' </summary>
    Dim Row As Integer
    Dim Column As Integer
    Public Sub New(ByVal NewRowIndex As Integer, ByVal NewColumnIndex As Integer)
        Row = NewRowIndex
        Column = NewColumnIndex
    End Sub
    ''' <summary>
    ''' For example, (2, 3) = (2, 3) is True, while (2, 3) = (2, 4) is False because the columns
    ''' differ.
    ''' </summary>
    Public Overloads Shared Operator =(ByVal ItemOne As ADPGridPosition, ByVal ItemTwo As ADPGridPosition) As Boolean
        If ItemOne.Row = ItemTwo.Row And _
            ItemOne.Column = ItemTwo.Column Then
            Return True
        Else
            Return False
        End If
    End Operator
    ''' <summary>
    ''' Always the opposite of =, true when either field differs, so (-1, 0) &lt;&gt; Empty is True.
    ''' </summary>
    Public Overloads Shared Operator <>(ByVal ItemOne As ADPGridPosition, ByVal ItemTwo As ADPGridPosition) As Boolean
        If ItemOne.Row <> ItemTwo.Row Or _
            ItemOne.Column <> ItemTwo.Column Then
            Return True
        Else
            Return False
        End If
    End Operator
End Structure
