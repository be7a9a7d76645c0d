''' <summary>
''' Placement and answer-related keys, numbered from 0 in listed order, with Full first.
''' </summary>
Public Enum Location
    Full
    Left
    Right
    Center
    Left_Center
    Right_Center
    Top
    Bottom
    AnsweredBy
    Answers
    CurrentAnswer
    CurrentAnswerBackendName
    HideAllAnswers
    LeftCenter
    Length
    Middle
    MiddleX
    MiddleX_Right
    Visible
End Enum
