Namespace Global.WeltaRia

    ''' <summary>
    ''' The base of a product's wrapping class (WRAP1), and the generic wrapping the data access
    ''' makes when the PK has none: its question groups, and the library object the program hands
    ''' in, through which the wrapping's hooks run. The generic one draws and changes nothing.
    ''' </summary>
    Public Class VSAWrapping
        Inherits AVSAWrapping

        Public Overrides Sub DrawMe()
        End Sub

        Public Overridable Sub QuestionChangeLogic(ByVal changedquestion As Question, ByVal origquestion As Question)
        End Sub

    End Class

End Namespace
