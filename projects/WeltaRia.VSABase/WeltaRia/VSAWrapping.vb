Namespace Global.WeltaRia

    ''' <summary>
    ''' The base of a product's wrapping class (WRAP1): its question groups, and the library
    ''' object the program hands in, through which the wrapping's hooks run.
    ''' </summary>
    Public MustInherit Class VSAWrapping
        Inherits AVSAWrapping

        Public Property LibraryObject As AVSALibrary

        Public MustOverride Sub DrawMe()

        Public MustOverride Sub QuestionChangeLogic(ByVal changedquestion As Question, ByVal origquestion As Question)

    End Class

End Namespace
