Namespace Global.ZALDETIA.Framework.DataAccessInterface

    ''' <summary>
    ''' The data access's working folder, as GP25 reads it (counting a job's TDL lites only under a test
    ''' folder). No given file declares it or sets it: it stays empty until the host sets it.
    ''' </summary>
    Public Class DataAccess
        Public Shared Property WorkingPath As String = ""
    End Class

End Namespace
