' Checks the JalriRix settings reader, its logging, its text helpers, the comma-file writer and
' the saw plug-in against one encrypted settings file. A shared constructor writes that file once
' into a process-wide scratch folder. Each test instance then makes that folder current so the
' relative log names resolve there, and Dispose puts the old folder back. The saw tests hand the
' plug-in a data access stub that counts its calls and returns no assemblies.
Imports System.IO
Imports JalriRix
Imports Xunit

''' <summary>
''' Module1 reads MilenixSettings.config.enc from the current folder once, on first use, and writes
''' its logs there: every test runs in one scratch folder that holds an encrypted settings file.
''' </summary>
Public Class JalriRixTests
    Implements IDisposable

    ''' <summary>
    ''' The name carries the process id, so every test in one run shares this folder and the logs
    ''' that build up in it.
    ''' </summary>
    Private Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "JalriRix.Tests." & Process.GetCurrentProcess().Id)
    ''' <summary>
    ''' This is captured when the instance is built, before the constructor changes folders, so
    ''' Dispose can restore it after each test.
    ''' </summary>
    Private ReadOnly previousFolder As String = Directory.GetCurrentDirectory()

    ''' <summary>
    ''' This runs once, before the first instance, so the encrypted file exists before any test
    ''' first touches Module1.
    ''' </summary>
    Shared Sub New()
        Directory.CreateDirectory(Folder)
        ' Machine 12's path points inside the scratch folder, and CredentialKey names the SawUser
        ' credential that the connection string test relies on.
        Dim settings As String =
            "<CONFIGURATION>" &
            "<GlobalSettings><Setting Environment=""Test""/></GlobalSettings>" &
            "<Applications><Application Key=""JalriRix"">" &
            "<Setting Debug=""True"" CredentialKey=""SawUser""/>" &
            "<Machines><Machine Key=""12"" MachinePath=""" & Path.Combine(Folder, "Saw", "out.csv") & """/></Machines>" &
            "</Application></Applications>" &
            "<Credentials><Credential Key=""SawUser"" TrustedConnection=""False"" UserID=""saw"" Password=""pw""/></Credentials>" &
            "<ConnectionSettings><ConnectionSetting Key=""Current_Milenix"" Server=""localhost"" Database=""Milenix""/></ConnectionSettings>" &
            "</CONFIGURATION>"
        ' The file name must be the one Module1 reads from the current folder.
        Call New TormeVex.Security.Encryption().Encrypt(settings, Path.Combine(Folder, "MilenixSettings.config.enc"))
    End Sub

    Public Sub New()
        Directory.SetCurrentDirectory(Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.SetCurrentDirectory(previousFolder)
    End Sub

    <Fact>
    Public Sub OutputFileNameGivesTheMachineKeyAndItsDataPathFromTheSettings()
        ' The name splits at "~~", and "12" must match the Machine Key in the settings for
        ' getMachinePath to find its MachinePath.
        Dim key As String = getMachineKey(Path.Combine(Folder, "ab12~~Saw.txt"))

        Assert.Equal("12", key)
        Assert.Equal(Path.Combine(Folder, "Saw", "out.csv"), getMachinePath(key))
    End Sub

    <Fact>
    Public Sub OutputFileNameWithoutSeparatorGivesNoKeyAndLogsTheError()
        ' Both calls return "" rather than throw: a name without "~~" gives a negative substring
        ' length, and "99" is no configured machine, so each error goes only to the log.
        Assert.Equal("", getMachineKey(Path.Combine(Folder, "ab12.txt")))
        Assert.Equal("", getMachinePath("99"))

        ' The log is appended to by every test in the folder, so the test checks only that these
        ' messages appear, not the whole text.
        Dim log As String = File.ReadAllText("JalriRixExceptions.txt")
        Assert.Contains("Length cannot be less than zero", log)
        Assert.Contains("not present in the dictionary", log)
    End Sub

    <Fact>
    Public Sub ConnectionStringUsesTheIntegrationsCredentialAndMilenixSetting()
        ' TrustedConnection="False" puts the credential's uid and Password into the string, ahead
        ' of the application name.
        Assert.Equal("Server=localhost;Database=Milenix;uid=saw;Password=pw;Application Name=JalriRix", mGetMilenixConnectionString())
    End Sub

    <Fact>
    Public Sub DebugSettingWritesTheDebugLine()
        Assert.True(getDebugFlag())

        WriteDebugLog("CreateMachineFile", "@BatchID = 7")

        ' The debug file keeps growing across tests, so only its last line is checked, and only
        ' past its first tab.
        Assert.EndsWith(vbTab & "CreateMachineFile" & vbTab & "@BatchID = 7", File.ReadAllLines("JalriRixDebug.txt").Last())
    End Sub

    ''' <summary>
    ''' The list reads only AssemblySequenceID from each item, so this class gives it just that
    ''' property.
    ''' </summary>
    Private Class Order
        Public Property AssemblySequenceID As Integer
    End Class

    <Fact>
    Public Sub DelimitedListJoinsTheAssemblySequenceIDs()
        ' The separator goes only between items, so two IDs give "10|11" with nothing after the
        ' last.
        Assert.Equal("10|11", mMakeDelimitedList(New ArrayList From {New Order With {.AssemblySequenceID = 10}, New Order With {.AssemblySequenceID = 11}}, "|"))
    End Sub

    <Fact>
    Public Sub FileNameLosesInvalidCharactersAndOuterSpaces()
        Assert.Equal("P7.csv", mRemoveInvalidFileNameChars(" P" & Path.GetInvalidFileNameChars()(0) & "7.csv "))
    End Sub

    ''' <summary>
    ''' One value holds quotes and one is DBNull, so the writer's quoting and empty-field cases both
    ''' show.
    ''' </summary>
    Private Shared Function ProgramTable() As DataTable
        Dim table As New DataTable
        table.Columns.Add("Block")
        table.Columns.Add("Code")
        table.Rows.Add("1", "G01 ""X""")
        table.Rows.Add("2", DBNull.Value)
        Return table
    End Function

    <Fact>
    Public Sub ProgramRowsAreWrittenAsPlainCommaLines()
        ' A fixed vbLf keeps the expected text the same on any platform.
        Dim writer As New StringWriter With {.NewLine = vbLf}

        RFC4180Writer.WriteDataTable(ProgramTable(), writer, False, False)

        ' Unquoted, the embedded quotes pass through as they are, and DBNull becomes an empty
        ' field after the comma.
        Assert.Equal("1,G01 ""X""" & vbLf & "2," & vbLf, writer.ToString())
    End Sub

    <Fact>
    Public Sub QuotedOutputHasHeadersAndDoubledQuotes()
        Dim writer As New StringWriter With {.NewLine = vbLf}

        RFC4180Writer.WriteDataTable(ProgramTable(), writer, True, True)

        ' Quoted, every field, headers included, is wrapped in quotes and each inner quote
        ' doubled: G01 "X" becomes "G01 ""X""", and DBNull becomes "".
        Assert.Equal("""Block"",""Code""" & vbLf & """1"",""G01 """"X""""""" & vbLf & """2"",""""" & vbLf, writer.ToString())
    End Sub

    ''' <summary>Hands the plug-in the batch's assemblies in place of the scheduler database.</summary>
    Private Class BatchDataAccess
        Inherits ZALDETIA.SchedulerNET.BaseDataAccess
        ''' <summary>
        ''' Counts calls, so a test can tell whether the plug-in asked for assemblies at all.
        ''' </summary>
        Public Asked As Integer

        Public Overrides Function GetAssemblyIDsForMachineAndBatch(BatchID As Integer, MachineID As Integer, ViewData As List(Of String), ViewType As ZALDETIA.View.ViewTypes) As List(Of ZALDETIA.SchedulerNET.AssemblyBatch)
            Asked += 1
            Return New List(Of ZALDETIA.SchedulerNET.AssemblyBatch)
        End Function
    End Class

    <Fact>
    Public Sub SawFileWithoutViewItemsAsksNothing()
        Dim data As New BatchDataAccess
        Dim saw As New ManawaSawSturtz With {.DataAccess = data, .OutputFilePath1 = Path.Combine(Folder, "ab12~~Saw.txt")}

        ' With no view items, CreateOutputFile returns False before it asks the data access
        ' anything.
        Assert.False(saw.CreateOutputFile(New ZALDETIA.SchedulerNET.CreateOutputFileParameters With {.BatchID = 7, .MachineID = 12, .ViewData = New List(Of String)}))
        Assert.Equal(0, data.Asked)
    End Sub

    <Fact>
    Public Sub SawFileFailsThroughTheConnectionWhenMilenixCannotBeReached()
        Dim data As New BatchDataAccess
        Dim saw As New ManawaSawSturtz With {.DataAccess = data, .OutputFilePath1 = Path.Combine(Folder, "ab12~~Saw.txt")}

        ' One view item makes the plug-in ask once for assemblies, then open a connection to
        ' localhost, whose SqlException reaches the caller.
        Assert.ThrowsAny(Of System.Data.SqlClient.SqlException)(Function() saw.CreateOutputFile(New ZALDETIA.SchedulerNET.CreateOutputFileParameters With {.BatchID = 7, .MachineID = 12, .ViewData = New List(Of String) From {"5"}}))
        Assert.Equal(1, data.Asked)
    End Sub

End Class
