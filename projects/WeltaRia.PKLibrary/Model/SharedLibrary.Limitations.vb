' The limitation metadata of the shared library, which no project holds: what a PK's limitations
' script (CalcLimitations) reports it can check.
Partial Public Class SharedLibrary

    ''' <summary>One limitation a PK library can check.</summary>
    Public Class LimitationMetaData
    End Class

    ''' <summary>The limitations a PK library can check.</summary>
    Public Class LimitationMetaDataList
        Inherits List(Of LimitationMetaData)
    End Class

End Class
