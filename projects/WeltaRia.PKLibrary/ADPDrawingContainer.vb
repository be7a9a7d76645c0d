''' <summary>
''' ADP Drawing container
''' </summary>
''' <remarks></remarks>
Public Structure ADPDrawingContainer
    ''' <summary>
    ''' Section number stored next to the parametric; only the constructor sets it in this code.
    ''' </summary>
    Public DrawSection As Integer
    Public Parametric As AAdvacnedDrawingParametric

    Public Sub New(ByVal NewParametric As AAdvacnedDrawingParametric, ByVal NewDrawSection As Integer)
        DrawSection = NewDrawSection
        Parametric = NewParametric
    End Sub
End Structure
