' A row of a PK attribute table as PKDataAccess hands it out, which no project holds: the row's
' table, its three keys and its value, copied from the data access's record.
Partial Public Class PKDataAccess

    ''' <summary>One row of an attribute table.</summary>
    Public Class AttributeRecord
        Public Property GroupID As Integer
        Public Property Attr1 As String
        Public Property Attr2 As String
        Public Property Attr3 As String
        Public Property AttrValue As String

        Public Sub New(ByVal Source As WeltaRia.FullAttributeRecord)
            GroupID = Source.GroupID
            Attr1 = Source.Attr1
            Attr2 = Source.Attr2
            Attr3 = Source.Attr3
            AttrValue = Source.AttrValue
        End Sub
    End Class

End Class

Partial Public Class PKDataAccess

    Private m_DataAccess As WeltaRia.Data.IAppDataAccess

    ''' <summary>The library's data access, as the application's, whose attribute tables the descriptions load.</summary>
    Public ReadOnly Property DataAccess As WeltaRia.Data.IAppDataAccess
        Get
            Return m_DataAccess
        End Get
    End Property

    ''' <summary>The rows the command gives, read forward once.</summary>
    Public Function ExecuteReader(ByVal Command As String) As IDataReader
        Return ExecuteQuery(Command).Tables(0).CreateDataReader()
    End Function

End Class
