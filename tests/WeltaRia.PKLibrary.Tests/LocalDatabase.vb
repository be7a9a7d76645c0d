' Creates a SQLite database in a new temporary folder for each test, writes its schema tables plus
' any statements the caller passes, and hands out LocalDataAccess objects pointed at that folder.
' Execute runs further statements on the same file at any time before disposal. QueryCache wraps a
' Hashtable so that attribute queries missing from it are run against this file and kept. Dispose
' clears SQLite's connection pools before deleting the folder so pooled connections do not hold
' the file open.
Imports System.Collections
Imports System.Data
Imports System.Data.SQLite
Imports System.IO
Imports TormeVex
Imports TormeVex.Brands
Imports TormeVex.CentralizedProductFiltering
Imports WeltaRia.Data

''' <summary>A brand's local database the test writes, opened by WeltaRia.Data's LocalDataAccess as the configurator opens each brand.</summary>
Public NotInheritable Class LocalDatabase
    Implements IDisposable

    ''' <summary>
    ''' A new GUID in "N" format (32 hex digits, no dashes) per instance keeps tests from sharing a
    ''' folder.
    ''' </summary>
    Private ReadOnly m_sDir As String = Path.Combine(Path.GetTempPath(), "PKLibraryTests", Guid.NewGuid().ToString("N"))
    Private ReadOnly m_sDatabase As String

    Public Sub New(ByVal ParamArray statements As String())
        Directory.CreateDirectory(m_sDir)
        ' The file name is the same for every instance; only the folder differs.
        m_sDatabase = Path.Combine(m_sDir, "paradigmplus.db3")
        ' The three base tables, with schema version 4, are written before the caller's
        ' statements, so those statements can insert into them.
        Execute("CREATE TABLE DBSchema (SchemaVersion int)", "INSERT INTO DBSchema VALUES (4)",
                "CREATE TABLE AttributesGroup (GroupID int, AttributesFormat int)",
                "CREATE TABLE Attributes (GroupID int, Attr1 text, Attr2 text, Attr3 text, AttrValue text, EffectiveDate datetime)")
        Execute(statements)
    End Sub

    Public Sub Execute(ByVal ParamArray statements As String())
        ' Each call opens one connection and runs the statements in order; a failing statement
        ' stops the rest, and the earlier ones stay applied because no transaction wraps them.
        Using connection As New SQLiteConnection("Data Source=" & m_sDatabase)
            connection.Open()
            For Each statement In statements
                Using command As New SQLiteCommand(statement, connection)
                    command.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Public Function Open() As LocalDataAccess
        Dim data As New LocalDataAccess()
        data.WorkingPath = m_sDir
        ' Initialize takes a long positional list: the database path, a new class factory,
        ' Imperial measurement types and today's dates are given, and most other slots are Nothing
        ' or empty.
        data.Initialize(m_sDatabase, Nothing, Nothing, String.Empty, ClassFactoryTests.NewFactory(), Nothing, Nothing, New ParadigmPerformanceList(),
            PKDataMethods.PKDLLDataMethod, New ParadigmPlusAppConfig(String.Empty, m_sDir), 5, New Hashtable(), DateTime.Today, DateTime.Today, False,
            Nothing, New BrandList(), 1, ManufacturerMeasurementTypes.Imperial, ManufacturerMeasurementTypes.Imperial, String.Empty, Nothing, Nothing,
            Nothing, Nothing, Nothing, Nothing, DateTime.Today, Nothing, String.Empty, New CentralizedProductFilterRuleSet(), WebConfiguratorContext.Unknown)
        ' PKPath and WorkingPath both point at the temporary folder.
        data.PKPath = m_sDir
        Return data
    End Function

    ''' <summary>A PK library's query cache, holding those given, that answers each attribute query it lacks from this database, as the library's OLE DB connection (not in Mono) would.</summary>
    Public Function QueryCache(ByVal given As Hashtable) As Hashtable
        ' The Hashtable copy constructor copies the given entries, so queries filled later are not
        ' added to the caller's table.
        Return New AttributeQueryCache(given, m_sDatabase)
    End Function

    Private NotInheritable Class AttributeQueryCache
        Inherits Hashtable

        Private ReadOnly m_sDatabase As String

        Public Sub New(ByVal given As Hashtable, ByVal database As String)
            MyBase.New(given)
            m_sDatabase = database
        End Sub

        Default Public Overrides Property Item(ByVal key As Object) As Object
            Get
                ' Only a missing key whose text contains " FROM Attributes " (spaces on both
                ' sides) is filled from the database; any other missing key yields Nothing from
                ' the base Hashtable.
                If Not ContainsKey(key) AndAlso CStr(key).Contains(" FROM Attributes ") Then
                    Dim table As New DataTable
                    ' The adapter opens and closes its own connection from the connection string
                    ' for this one fill.
                    Using adapter As New SQLiteDataAdapter(CStr(key), "Data Source=" & m_sDatabase)
                        adapter.Fill(table)
                    End Using
                    ' The filled table is stored under the query, so a repeated read of the same
                    ' query is served from memory.
                    MyBase.Item(key) = table
                End If
                Return MyBase.Item(key)
            End Get
            Set(ByVal value As Object)
                MyBase.Item(key) = value
            End Set
        End Property
    End Class

    Public Sub Dispose() Implements IDisposable.Dispose
        ' An IOException from the delete is caught and ignored, leaving the folder in the temp
        ' path.
        SQLiteConnection.ClearAllPools()
        Try
            Directory.Delete(m_sDir, True)
        Catch ex As IOException
        End Try
    End Sub

End Class
