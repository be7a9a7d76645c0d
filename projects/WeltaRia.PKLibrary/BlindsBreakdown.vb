''' <summary>
''' All fields are text, and a new value holds Nothing in each, not empty strings.
''' </summary>
Public Structure BlindsBreakdown
    Dim Type As String '- Type of blind - i.e. none, vertical pleated, tilt blind
    Dim Description As String '- Description of the blind
    Dim FrameColor As String '- the color of the frame of the blind 
    Dim SlatColor As String '- the color of the blind

End Structure
