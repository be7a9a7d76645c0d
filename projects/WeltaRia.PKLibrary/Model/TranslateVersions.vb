' The translation versions that QATranslate_IsTranslateAllowed compares with a unit's "Translate
' Helper" release number, written from their callers: no project gives their release numbers, so each
' stands at 0 (a unit is translated by it only when its helper is below 0).

''' <summary>The species, finish and colour filters' translation versions.</summary>
Public Enum QATranslate
    Airspace
End Enum

''' <summary>The performance filters' translation versions.</summary>
Public Enum QATranslations
    StormGuardAnsDefaulting
End Enum

''' <summary>The unit filters' translation versions.</summary>
Public Enum QATranslate_Areas
    AreaPull
End Enum

''' <summary>The grille filters' translation versions.</summary>
Public Enum QATranslate_ProductRadioButtonbyDefaultOption
    GrillType
End Enum

''' <summary>The hardware and accessories filters' translation versions.</summary>
Public Enum QA_QuestionLogicID
    IncludeClosetSlidingDoor
End Enum

''' <summary>The casing filters' translation versions.</summary>
Public Enum PSS_BasicSashFrameType
    Casing
End Enum

''' <summary>The library's constants: the translation versions of the hardware filters' translated questions.</summary>
Public NotInheritable Class Constants
    Public Enum TranslatedQuestionnames
        ComponentFlags
    End Enum
End Class
