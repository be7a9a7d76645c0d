' A row of a PK attribute table as PKDataAccess hands it out, which no part holds.
Partial Public Class PKDataAccess

    ''' <summary>One row of an attribute table.</summary>
    Public Class AttributeRecord
    End Class

End Class
