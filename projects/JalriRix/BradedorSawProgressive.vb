' Writes machine data files for one batch and machine from the result sets of a stored procedure.
' CreateOutputFile gets the procedure name, the machine key and the target path from helper
' functions and runs the procedure once through a SqlDataAdapter. It then writes one
' comma-separated file per row of the first result table, filled with the matching rows of the
' second table. Settings arrive through write-only properties that the caller must set before
' CreateOutputFile, chiefly OutputFilePath1, DataAccess and CurrentViewType. The other
' CreateOutputFile overload only throws.
Imports System.Data.SqlClient
Imports ZALDETIA.SchedulerNET
Imports System.IO
Imports System.Data.Common

Public Class BradedorSawProgressive
    Implements ICreateMachineIntegrationFile
    Private pConfigXML As System.Xml.XmlNode
    Private pDefaultFileName1 As String = ""
    Private pDefaultFileName2 As String = ""
    Private pOutputFilePath1 As String = ""
    Private pOutputFilePath2 As String = ""
    Private pCurrentViewType As ZALDETIA.View.ViewTypes
    Private pDataAccess As ZALDETIA.SchedulerNET.BaseDataAccess
    Private pUseView As Boolean
    Private pScheduleNumber As String
    Private pScheduleTitle As String
    WriteOnly Property ConfigXML As System.Xml.XmlNode Implements ICreateMachineIntegrationFile.ConfigXML
        Set(ByVal value As System.Xml.XmlNode)
            pConfigXML = value
        End Set
    End Property

    ''' <summary>
    ''' Always throws, so callers of this integration must use the overload that takes
    ''' CreateOutputFileParameters.
    ''' </summary>
    Function CreateOutputFile(ByVal WorkOrderID As Integer, ByVal AssemblySequenceIDs As String) As Boolean Implements ICreateMachineIntegrationFile.CreateOutputFile
        Throw New Exception("This integration does not implement Public Function CreateOutputFile(ByVal WorkOrderID As Integer, ByVal AssemblySequenceIDs As String) As Boolean")
    End Function

    Function CreateOutputFile(ByVal parameters As CreateOutputFileParameters) As Boolean Implements ICreateMachineIntegrationFile.CreateOutputFile
        ' Holds the full file names already created during this call; a name found here is
        ' appended to instead of being recreated.
        Dim oFirstFileFound As New ArrayList
        Dim oAssemblyBatchData As List(Of AssemblyBatch)
        ' The connection is built here but opened only when there is view data, so the Close calls
        ' at the end can also run on a connection that was never opened, which SqlConnection
        ' permits.
        Dim oCNC_Connection As New SqlConnection(mGetMilenixConnectionString())
        Dim oCNC_Command As New SqlCommand
        Dim oSystematixData As New DataSet
        Dim oSystematixFileStreamWriter As StreamWriter = Nothing
        Dim oAssemblyProgramData As New DataTable
        Dim oSystematixFileName As String
        Dim sStoredProcedure As String = ""
        Dim oMachineKey As String
        Dim sDataPath As String = ""
        Dim oSystematixFilePath As String
        Dim oSystematixFileInfoRows1() As DataRow

        WriteDebugLog("CreateMachineFile", "========== ROUTINE START BradedorSawProgressive ==========")
        WriteDebugLog("CreateMachineFile", "ScheduleID = " & parameters.ScheduleID.ToString & ", oViewData.Count = " & parameters.ViewData.Count.ToString & ", OutputFilePath1.value = " & Me.OutputFilePath1)

        ' The procedure name, the machine key from OutputFilePath1 and the data path from that key
        ' are all resolved before the view data is checked.
        sStoredProcedure = getMilenixSproc()
        oMachineKey = getMachineKey(Me.OutputFilePath1)
        sDataPath = getMachinePath(oMachineKey)

        oFirstFileFound.Clear()

        ' With no view data nothing is queried, no folder is created and no file is written.
        If parameters.ViewData.Count > 0 Then
            oAssemblyBatchData = pDataAccess.GetAssemblyIDsForMachineAndBatch(parameters.BatchID, parameters.MachineID, parameters.ViewData, pCurrentViewType)
            ' Only the directory part of the data path is kept, so the data path is read as a full
            ' file path; C:\out\saw.csv gives C:\out, and every file the procedure names is placed
            ' there.
            oSystematixFilePath = Path.GetDirectoryName(mRemoveInvalidPathChars(sDataPath))  ' --- Strip invalid file/path characters
            If Not Directory.Exists(oSystematixFilePath) Then
                Directory.CreateDirectory(oSystematixFilePath)
            End If

            '--- Open the db connection and set up the db command
            oCNC_Connection.Open()
            oCNC_Command.CommandText = sStoredProcedure
            oCNC_Command.CommandType = CommandType.StoredProcedure
            ' Gives the procedure up to 300 seconds before the command times out.
            oCNC_Command.CommandTimeout = 300
            oCNC_Command.Connection = oCNC_Connection

            '--- Set up the parameters
            oCNC_Command.Parameters.AddWithValue("@BatchID", parameters.BatchID)
            oCNC_Command.Parameters.AddWithValue("@MachineID", parameters.MachineID)
            oCNC_Command.Parameters.AddWithValue("@MachineKey", oMachineKey)
            oCNC_Command.Parameters.AddWithValue("Results", "")
            ' Marked as the return value, so the empty string given above is not sent as an input.
            oCNC_Command.Parameters.Item("Results").Direction = ParameterDirection.ReturnValue
            WriteDebugLog("CreateMachineFile", "@BatchID = " & parameters.BatchID.ToString & " @MachineID = " & parameters.MachineID.ToString & " @MachineKey = " & oMachineKey)

            Try
                '--- Execute the Systematix DXS file creater stored procedure
                Dim oSystemtixSqlDataAdapter = New SqlDataAdapter
                oSystemtixSqlDataAdapter.SelectCommand = oCNC_Command
                ' Fill loads each result set into the DataSet in order. The loop below expects
                ' table 0 to list the output files by FileName and table 1 to hold the program
                ' lines, each tagged with its FileName.
                oSystemtixSqlDataAdapter.Fill(oSystematixData)

                '--- Create the NC file
                For Each oSystematixFileInfoRow As DataRow In oSystematixData.Tables(0).Rows
                    oSystematixFileName = Path.Combine(oSystematixFilePath, mRemoveInvalidFileNameChars(oSystematixFileInfoRow.Item("FileName")))
                    ' A name already written in this call is appended to. A name met for the first
                    ' time gets a new StreamWriter, which overwrites any file left from an earlier
                    ' run. For example, two table-0 rows that both name P1.csv give one overwrite
                    ' and then one append. And does not short-circuit, so both conditions are
                    ' always evaluated.
                    If File.Exists(oSystematixFileName) And oFirstFileFound.Contains(oSystematixFileName) Then
                        oSystematixFileStreamWriter = File.AppendText(oSystematixFileName)
                    Else
                        oSystematixFileStreamWriter = New StreamWriter(oSystematixFileName)
                        oFirstFileFound.Add(oSystematixFileName)
                    End If

                    '--- Get all of the program blocks for the currrent file name
                    oAssemblyProgramData = oSystematixData.Tables(1).Clone
                    ' Single quotes in the file name are doubled so the filter expression stays
                    ' valid; the name A'B.csv gives FileName = 'A''B.csv'.
                    oSystematixFileInfoRows1 = oSystematixData.Tables(1).Select(CStr("FileName = '" & Replace(CStr(oSystematixFileInfoRow.Item("FileName")), "'", "''") & "'"))
                    For Each oRow As DataRow In oSystematixFileInfoRows1
                        oAssemblyProgramData.Rows.Add(oRow.ItemArray)
                    Next oRow
                    ' FileName serves only as the grouping key, so it is dropped before the rows
                    ' are written.
                    oAssemblyProgramData.Columns.Remove("FileName")
                    ' Writes the rows with no header line and no quoting.
                    RFC4180Writer.WriteDataTable(oAssemblyProgramData, oSystematixFileStreamWriter, False, False)
                    ' Each file is closed inside the loop before the next row opens another
                    ' writer.
                    oSystematixFileStreamWriter.Close()
                Next
            Catch ex As Exception
                WriteExceptionLog(ex)
                ' A failure in the fill or in the file writing is logged and rethrown with the
                ' procedure name, keeping the original as the inner exception. Failures before
                ' this block, such as opening the connection or creating the folder, propagate
                ' unwrapped.
                Throw New Exception("Error on call to stored procedure " & sStoredProcedure & " in method CreateOutputFile", ex)
            Finally
                ' Closes the last writer and the connection whether or not the loop finished.
                If oSystematixFileStreamWriter IsNot Nothing Then oSystematixFileStreamWriter.Close()
                oCNC_Connection.Close()
            End Try

        End If
        ' Also reached when there was no view data and the connection was never opened.
        oCNC_Connection.Close()

    End Function

    WriteOnly Property CurrentViewType As ZALDETIA.View.ViewTypes Implements ICreateMachineIntegrationFile.CurrentViewType
        Set(ByVal value As ZALDETIA.View.ViewTypes)
            pCurrentViewType = value
        End Set
    End Property

    ''' <summary>
    ''' Supplies the object used to fetch assembly IDs for the batch and machine; it must be set
    ''' before CreateOutputFile.
    ''' </summary>
    WriteOnly Property DataAccess As BaseDataAccess Implements ICreateMachineIntegrationFile.DataAccess
        Set(ByVal value As BaseDataAccess)
            pDataAccess = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing in the class assigns pDefaultFileName1, so this returns its initial empty value;
    ''' DefaultFileName2 behaves the same way.
    ''' </summary>
    ReadOnly Property DefaultFileName1 As String Implements ICreateMachineIntegrationFile.DefaultFileName1
        Get
            Return pDefaultFileName1
        End Get
    End Property

    ReadOnly Property DefaultFileName2 As String Implements ICreateMachineIntegrationFile.DefaultFileName2
        Get
            Return pDefaultFileName2
        End Get
    End Property

    ''' <summary>
    ''' CreateOutputFile reads this value to derive the machine key, so it must be set first.
    ''' </summary>
    Property OutputFilePath1 As String Implements ICreateMachineIntegrationFile.OutputFilePath1
        Set(ByVal value As String)
            pOutputFilePath1 = value
        End Set
        Get
            Return pOutputFilePath1
        End Get
    End Property

    WriteOnly Property OutputFilePath2 As String Implements ICreateMachineIntegrationFile.OutputFilePath2
        Set(ByVal value As String)
            pOutputFilePath2 = value
        End Set
    End Property

    WriteOnly Property UseView As Boolean Implements ICreateMachineIntegrationFile.UseView
        Set(ByVal value As Boolean)
            pUseView = value
        End Set
    End Property

End Class
