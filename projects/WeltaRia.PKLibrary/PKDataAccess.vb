' Runs read-only queries against the library's database, using SqlClient when the library is in
' remote mode and OleDb otherwise. Both constructors pass through SetConnectionProperties, which
' copies the mode and connection string and creates one connection of the matching kind. Each
' query opens that connection, fills a new DataSet through an adapter kept in a field, and closes
' the connection. Dispose releases whichever adapter and connection exist.
Imports System.Data.OleDb
Imports System.Data.SqlClient

Public Class PKDataAccess
    Implements IDisposable

    Private m_OleDbConnStr As String
    Private m_SQLConnStr As String
    ''' <summary>
    ''' Set once from the library in SetConnectionProperties and tested by every query method to
    ''' pick the SQL Server or OleDb path.
    ''' </summary>
    Private m_bRemote As Boolean
    Private m_SQLConn As SqlConnection
    Private m_OleDbConn As OleDbConnection
    ''' <summary>
    ''' Each query replaces the adapter in these fields, so they hold the most recent one for
    ''' Dispose to release.
    ''' </summary>
    Private m_SQLDA As SqlDataAdapter
    Private m_OleDbDA As OleDbDataAdapter
        Public ReadOnly Property RemoteMode() As Boolean
        Get
            Return m_bRemote
        End Get
        End Property
        ''' <summary>
        ''' Both constructors reduce to the library object; this overload takes it from
        ''' LibraryObject.
        ''' </summary>
        Public Sub New(ByVal oLibrary As AVSAPKLibrary)
            SetConnectionProperties(oLibrary.LibraryObject)
        End Sub
        Public Sub New(ByVal LibraryObject As AVSALibrary)
            SetConnectionProperties(LibraryObject)
        End Sub
        ''' <summary>
        ''' Only the connection matching RemoteMode is created. The other connection string and
        ''' connection stay Nothing, which the null checks in Dispose rely on.
        ''' </summary>
        Public Sub SetConnectionProperties(ByVal oLibrary As AVSALibrary)
            m_bRemote = oLibrary.RemoteMode
            m_DataAccess = CType(oLibrary.DataAccess, WeltaRia.Data.IAppDataAccess)

                If (m_bRemote) Then
                m_SQLConnStr = oLibrary.DataAccess.ConnectionString
                m_SQLConn = New SqlConnection(m_SQLConnStr)
                Else
                m_OleDbConnStr = oLibrary.DataAccess.ConnectionString
                m_OleDbConn = New OleDbConnection(m_OleDbConnStr)

                End If

        End Sub
        ''' <summary>
        ''' The null checks let Dispose run in either mode, and resetting the fields to Nothing
        ''' makes a second call do nothing.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose

        If (Not m_OleDbDA Is Nothing) Then
            m_OleDbDA.Dispose()
            m_OleDbDA = Nothing
        End If
        If (Not m_OleDbConn Is Nothing) Then
            m_OleDbConn.Dispose()
            m_OleDbConn = Nothing
        End If
        '****************
        If (Not m_SQLDA Is Nothing) Then
            m_SQLDA.Dispose()
            m_SQLDA = Nothing
        End If
        If (Not m_SQLConn Is Nothing) Then
            m_SQLConn.Dispose()
            m_SQLConn = Nothing
        End If

    End Sub

        ''' <summary>
        ''' Command is passed on unchanged, so the caller must supply SQL the active provider
        ''' accepts.
        ''' </summary>
        Public Function ExecuteQuery(ByVal Command As String) As DataSet
            Dim ds As DataSet
            If (m_bRemote) Then
                ds = ExecuteSQLQuery(Command)
            Else
                ds = ExecuteOleDbQuery(Command)
            End If

            Return ds
        End Function

        Public Function LookupAttribute(ByVal GroupID As Integer) As DataSet

            Dim sbSQL As New System.Text.StringBuilder
            Dim ds As DataSet

            sbSQL.Append("SELECT Attributes.GroupID, Attributes.Attr1, Attributes.Attr2, Attributes.Attr3, Attributes.AttrValue, Attributes.fldDesc, Attributes.EffectiveDate FROM Attributes")
            ' GroupID is written into the SQL as a number, so no quoting is needed.
            sbSQL.Append(" WHERE Attributes.GroupID = " & GroupID.ToString)

            If (m_bRemote) Then
                ds = ExecuteSQLQuery(sbSQL.ToString)
            Else
                ds = ExecuteOleDbQuery(sbSQL.ToString)
            End If

            Return ds

        End Function
        Public Function LookupAttribute(ByVal GroupID As Integer, ByVal Attr1 As String) As DataSet

            Dim sbSQL As New System.Text.StringBuilder
            Dim ds As DataSet

            sbSQL.Append("SELECT Attributes.GroupID, Attributes.Attr1, Attributes.Attr2, Attributes.Attr3, Attributes.AttrValue, Attributes.fldDesc, Attributes.EffectiveDate FROM Attributes")
            sbSQL.Append(" WHERE Attributes.GroupID = " & GroupID.ToString)
            ' Single quotes in Attr1 are doubled so the value stays inside its quoted literal: a'b
            ' becomes 'a''b'.
            sbSQL.Append(" AND Attributes.Attr1 = '" & Replace(Attr1, "'", "''") & "'")

            If (m_bRemote) Then
                ds = ExecuteSQLQuery(sbSQL.ToString)
            Else
                ds = ExecuteOleDbQuery(sbSQL.ToString)
            End If

            Return ds

        End Function
        Public Function LookupAttribute(ByVal GroupID As Integer, ByVal Attr1 As String, ByVal Attr2 As String) As DataSet

            Dim sbSQL As New System.Text.StringBuilder
            Dim ds As DataSet

            sbSQL.Append("SELECT Attributes.GroupID, Attributes.Attr1, Attributes.Attr2, Attributes.Attr3, Attributes.AttrValue, Attributes.fldDesc, Attributes.EffectiveDate FROM Attributes")
            sbSQL.Append(" WHERE Attributes.GroupID = " & GroupID.ToString)
            sbSQL.Append(" AND Attributes.Attr1 = '" & Replace(Attr1, "'", "''") & "'")
            sbSQL.Append(" AND Attributes.Attr2 = '" & Replace(Attr2, "'", "''") & "'")

            If (m_bRemote) Then
                ds = ExecuteSQLQuery(sbSQL.ToString)
            Else
                ds = ExecuteOleDbQuery(sbSQL.ToString)
            End If

            Return ds

        End Function
        ''' <summary>
        ''' Each extra attribute adds one more AND condition, quoted the same way, so all given
        ''' attributes must match.
        ''' </summary>
        Public Function LookupAttribute(ByVal GroupID As Integer, ByVal Attr1 As String, ByVal Attr2 As String, ByVal Attr3 As String) As DataSet

            Dim sbSQL As New System.Text.StringBuilder
            Dim ds As DataSet

            sbSQL.Append("SELECT Attributes.GroupID, Attributes.Attr1, Attributes.Attr2, Attributes.Attr3, Attributes.AttrValue, Attributes.fldDesc, Attributes.EffectiveDate FROM Attributes")
            sbSQL.Append(" WHERE Attributes.GroupID = " & GroupID.ToString)
            sbSQL.Append(" AND Attributes.Attr1 = '" & Replace(Attr1, "'", "''") & "'")
            sbSQL.Append(" AND Attributes.Attr2 = '" & Replace(Attr2, "'", "''") & "'")
            sbSQL.Append(" AND Attributes.Attr3 = '" & Replace(Attr3, "'", "''") & "'")


            If (m_bRemote) Then
                ds = ExecuteSQLQuery(sbSQL.ToString)
            Else
                ds = ExecuteOleDbQuery(sbSQL.ToString)
            End If

            Return ds

        End Function
        ''' <summary>
        ''' Throws when the connection string is empty. Open runs before the Try, so a failed Open
        ''' throws without reaching Finally; once open, Finally closes the connection even when Fill
        ''' throws.
        ''' </summary>
        Private Function ExecuteSQLQuery(ByVal Command As String) As DataSet
            Dim ds As New DataSet()

            If m_SQLConnStr.Length > 0 Then
                m_SQLConn.Open()
                Try
                    m_SQLDA = New SqlDataAdapter(Command, m_SQLConn)
                    m_SQLDA.Fill(ds)
                Finally
                    m_SQLConn.Close()
                End Try
            Else
                Throw New Exception("Connect string not set")

            End If
            Return (ds)

        End Function

        ''' <summary>
        ''' Mirrors ExecuteSQLQuery with the OleDb connection and adapter.
        ''' </summary>
        Private Function ExecuteOleDbQuery(ByVal Command As String) As DataSet
            Dim ds As New DataSet()

            If m_OleDbConnStr.Length > 0 Then
                m_OleDbConn.Open()
                Try
                    m_OleDbDA = New OleDbDataAdapter(Command, m_OleDbConn)
                    m_OleDbDA.Fill(ds)
                Finally
                    m_OleDbConn.Close()
                End Try
            Else
                Throw New Exception("Connect string not set")

            End If
            Return (ds)

        End Function

End Class
