' Writes machine data files for one batch and machine from the result sets of a stored procedure.
' CreateOutputFile gets the procedure name, the machine key and a data path from helper functions
' and calls the procedure once. For each output file listed in the first result table, it writes
' the matching rows of the second table as comma-separated lines into the data path's folder. The
' caller sets the write-only properties, above all OutputFilePath1, DataAccess and
' CurrentViewType, before calling CreateOutputFile. The other overload only throws.
Imports System.Data.SqlClient
Imports ZALDETIA.SchedulerNET
Imports System.IO
Imports System.Data.Common

Public Class BradedorSawSystematix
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
    ''' Unsupported in this integration; any call raises an exception, so only the parameters
    ''' overload produces files.
    ''' </summary>
    Function CreateOutputFile(ByVal WorkOrderID As Integer, ByVal AssemblySequenceIDs As String) As Boolean Implements ICreateMachineIntegrationFile.CreateOutputFile
        Throw New Exception("This integration does not implement Public Function CreateOutputFile(ByVal WorkOrderID As Integer, ByVal AssemblySequenceIDs As String) As Boolean")
    End Function

    Function CreateOutputFile(ByVal parameters As CreateOutputFileParameters) As Boolean Implements ICreateMachineIntegrationFile.CreateOutputFile
        ' Tracks the file names created so far in this call, so a later row with the same name
        ' appends rather than overwrites.
        Dim oFirstFileFound As New ArrayList
        Dim oAssemblyBatchData As List(Of AssemblyBatch)
        ' Opened only inside the view-data branch; closing a SqlConnection that was never opened
        ' is allowed, so the final Close is harmless when no data came in.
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

        WriteDebugLog("CreateMachineFile", "========== ROUTINE START BradedorSawSystematix ==========")
        WriteDebugLog("CreateMachineFile", "ScheduleID = " & parameters.ScheduleID.ToString & ", oViewData.Count = " & parameters.ViewData.Count.ToString & ", OutputFilePath1.value = " & Me.OutputFilePath1)

        sStoredProcedure = getMilenixSproc()
        ' The machine key comes from OutputFilePath1, and the data path comes from that key.
        oMachineKey = getMachineKey(Me.OutputFilePath1)
        sDataPath = getMachinePath(oMachineKey)

        oFirstFileFound.Clear()

        ' An empty view list skips the query, the folder creation and all file output.
        If parameters.ViewData.Count > 0 Then
            oAssemblyBatchData = pDataAccess.GetAssemblyIDsForMachineAndBatch(parameters.BatchID, parameters.MachineID, parameters.ViewData, pCurrentViewType)
            ' GetDirectoryName keeps only the folder of the data path; D:\saw\out.csv gives
            ' D:\saw, and all output files are written there under the names the procedure
            ' supplies.
            oSystematixFilePath = Path.GetDirectoryName(mRemoveInvalidPathChars(sDataPath))  ' --- Strip invalid file/path characters
            If Not Directory.Exists(oSystematixFilePath) Then
                Directory.CreateDirectory(oSystematixFilePath)
            End If

            '--- Open the db connection and set up the db command
            oCNC_Connection.Open()
            oCNC_Command.CommandText = sStoredProcedure
            oCNC_Command.CommandType = CommandType.StoredProcedure
            ' Allows the procedure up to 300 seconds to run.
            oCNC_Command.CommandTimeout = 300
            oCNC_Command.Connection = oCNC_Connection

            '--- Set up the parameters
            oCNC_Command.Parameters.AddWithValue("@BatchID", parameters.BatchID)
            oCNC_Command.Parameters.AddWithValue("@MachineID", parameters.MachineID)
            oCNC_Command.Parameters.AddWithValue("@MachineKey", oMachineKey)
            oCNC_Command.Parameters.AddWithValue("Results", "")
            ' Set as the return value slot, so the empty string above is not passed to the
            ' procedure.
            oCNC_Command.Parameters.Item("Results").Direction = ParameterDirection.ReturnValue
            WriteDebugLog("CreateMachineFile", "@BatchID = " & parameters.BatchID.ToString & " @MachineID = " & parameters.MachineID.ToString & " @MachineKey = " & oMachineKey)

            Try
                '--- Execute the Systematix DXS file creater stored procedure
                Dim oSystemtixSqlDataAdapter = New SqlDataAdapter
                oSystemtixSqlDataAdapter.SelectCommand = oCNC_Command
                ' Each result set becomes one table in the DataSet in order. Table 0 lists the
                ' output files by FileName, and table 1 holds the lines, each carrying the
                ' FileName it belongs to.
                oSystemtixSqlDataAdapter.Fill(oSystematixData)

                '--- Create the NC file
                For Each oSystematixFileInfoRow As DataRow In oSystematixData.Tables(0).Rows
                    oSystematixFileName = Path.Combine(oSystematixFilePath, mRemoveInvalidFileNameChars(oSystematixFileInfoRow.Item("FileName")))
                    ' Appends only when the file exists and was created earlier in this call.
                    ' Otherwise a new StreamWriter replaces any older file of that name. Two
                    ' table-0 rows naming S1.csv therefore give one overwrite followed by one
                    ' append. And evaluates both sides every time.
                    If File.Exists(oSystematixFileName) And oFirstFileFound.Contains(oSystematixFileName) Then
                        oSystematixFileStreamWriter = File.AppendText(oSystematixFileName)
                    Else
                        oSystematixFileStreamWriter = New StreamWriter(oSystematixFileName)
                        oFirstFileFound.Add(oSystematixFileName)
                    End If

                    '--- Get all of the program blocks for the currrent file name
                    oAssemblyProgramData = oSystematixData.Tables(1).Clone
                    ' Declared inside the loop, so each file starts with a fresh array of matching
                    ' rows.
                    Dim oSystematixFileInfoRows() As DataRow
                    ' Quotes in the name are doubled to keep the filter valid; A'B.csv becomes
                    ' FileName = 'A''B.csv'.
                    oSystematixFileInfoRows = oSystematixData.Tables(1).Select(CStr("FileName = '" & Replace(CStr(oSystematixFileInfoRow.Item("FileName")), "'", "''") & "'"))
                    For Each oRow As DataRow In oSystematixFileInfoRows
                        oAssemblyProgramData.Rows.Add(oRow.ItemArray)
                    Next oRow
                    ' The grouping column is removed so it does not appear in the written lines.
                    oAssemblyProgramData.Columns.Remove("FileName")
                    ' No header line and no quoting of values.
                    RFC4180Writer.WriteDataTable(oAssemblyProgramData, oSystematixFileStreamWriter, False, False)
                    ' Closes the file before the next row opens another writer on the same or
                    ' another name.
                    oSystematixFileStreamWriter.Close()
                Next
            Catch ex As Exception
                WriteExceptionLog(ex)
                ' Errors from the fill or the writing are logged and rethrown with the procedure
                ' name, keeping the original as the inner exception. Errors in the earlier setup
                ' steps, such as the folder creation or Open, propagate unwrapped.
                Throw New Exception("Error on call to stored procedure " & sStoredProcedure & " in method CreateOutputFile", ex)
            Finally
                ' Runs on success and failure, so the last writer and the connection are released
                ' either way.
                If oSystematixFileStreamWriter IsNot Nothing Then
                    oSystematixFileStreamWriter.Close()
                End If
                oCNC_Connection.Close()
            End Try

        End If
        ' Also reached when the view data was empty.
        oCNC_Connection.Close()

    End Function

    WriteOnly Property CurrentViewType As ZALDETIA.View.ViewTypes Implements ICreateMachineIntegrationFile.CurrentViewType
        Set(ByVal value As ZALDETIA.View.ViewTypes)
            pCurrentViewType = value
        End Set
    End Property

    ''' <summary>
    ''' Needed by CreateOutputFile to fetch assembly IDs; set it before that call.
    ''' </summary>
    WriteOnly Property DataAccess As BaseDataAccess Implements ICreateMachineIntegrationFile.DataAccess
        Set(ByVal value As BaseDataAccess)
            pDataAccess = value
        End Set
    End Property

    ''' <summary>
    ''' pDefaultFileName1 is never assigned in this class, so this always returns the initial empty
    ''' value; DefaultFileName2 is the same.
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
    ''' Read by CreateOutputFile to derive the machine key.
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
