' Writes CNC program files for one batch and machine from the result sets of a stored procedure,
' arranging them in folders by batch and cart. CreateOutputFile gets the procedure name, the
' machine key and a data path from helper functions and runs the procedure once. For each row of
' the first result table, it builds the folder path, opens the program file and writes the
' matching rows of the second table as comma-separated lines. The data path supplies both the base
' folder and the file extension. Settings arrive through write-only properties set before
' CreateOutputFile; the other overload only throws.
Imports System.Data.SqlClient
Imports ZALDETIA.SchedulerNET
Imports System.IO
Imports System.Data.Common

Public Class ManawaCNC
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
    ''' Always throws; only the parameters overload writes program files.
    ''' </summary>
    Function CreateOutputFile(ByVal WorkOrderID As Integer, ByVal AssemblySequenceIDs As String) As Boolean Implements ICreateMachineIntegrationFile.CreateOutputFile
        Throw New Exception("This integration does not implement Public Function CreateOutputFile(ByVal WorkOrderID As Integer, ByVal AssemblySequenceIDs As String) As Boolean")
    End Function

    Function CreateOutputFile(ByVal parameters As CreateOutputFileParameters) As Boolean Implements ICreateMachineIntegrationFile.CreateOutputFile
        ' Full paths of program files created during this call; a path listed here is appended to
        ' instead of being replaced.
        Dim oFirstFileFound As New ArrayList
        Dim oAssemblyBatchData As List(Of AssemblyBatch)
        ' Opened only when there is view data; closing it unopened at the end is permitted by
        ' SqlConnection.
        Dim oCNC_Connection As New SqlConnection(mGetMilenixConnectionString())
        Dim oCNC_Command As New SqlCommand
        Dim oSystematixData As New DataSet
        Dim oSystematixFileStreamWriter As StreamWriter = Nothing
        Dim oAssemblyProgramData As New DataTable
        Dim oSystematixFileName As String
        Dim oSystematixFilePath As String
        Dim oSystematixFileExt As String
        Dim oSystematixFileType As String = ""
        Dim oMachineKey As String
        Dim sDataPath As String = ""
        Dim oSystematixFileInfoRows() As DataRow

        WriteDebugLog("CreateMachineFile", "========== ROUTINE START ManawaCNC ==========")
        WriteDebugLog("CreateMachineFile", "ScheduleID = " & parameters.ScheduleID.ToString & ", oViewData.Count = " & parameters.ViewData.Count.ToString & ", OutputFilePath1.value = " & Me.OutputFilePath1)

        ' oSystematixFileType holds the stored procedure name and becomes the command text below.
        oSystematixFileType = getMilenixSproc()
        oMachineKey = getMachineKey(Me.OutputFilePath1)
        sDataPath = getMachinePath(oMachineKey)

        oFirstFileFound.Clear()

        ' Without view data nothing is queried and no folder or file is created.
        If parameters.ViewData.Count > 0 Then
            oAssemblyBatchData = pDataAccess.GetAssemblyIDsForMachineAndBatch(parameters.BatchID, parameters.MachineID, parameters.ViewData, pCurrentViewType)

            '--- Open the db connection and set up the db command
            oCNC_Connection.Open()
            oCNC_Command.CommandText = oSystematixFileType
            oCNC_Command.CommandType = CommandType.StoredProcedure
            ' Up to 300 seconds for the procedure.
            oCNC_Command.CommandTimeout = 300
            oCNC_Command.Connection = oCNC_Connection

            '--- Set up the parameters
            oCNC_Command.Parameters.AddWithValue("@BatchID", parameters.BatchID)
            oCNC_Command.Parameters.AddWithValue("@MachineID", parameters.MachineID)
            oCNC_Command.Parameters.AddWithValue("@MachineKey", oMachineKey)
            oCNC_Command.Parameters.AddWithValue("Results", "")
            ' The return value slot; the empty string here is not sent as input.
            oCNC_Command.Parameters.Item("Results").Direction = ParameterDirection.ReturnValue
            WriteDebugLog("CreateMachineFile", "@BatchID = " & parameters.BatchID.ToString & " @MachineID = " & parameters.MachineID.ToString & " @MachineKey = " & oMachineKey)

            Try
                '--- Execute the Systematix stored procedure
                Dim oSystemtixSqlDataAdapter = New SqlDataAdapter
                oSystemtixSqlDataAdapter.SelectCommand = oCNC_Command
                ' Each result set is loaded as one table in order. Table 0 has one row per program
                ' with BatchName, Cart and ProgramName. Table 1 holds the program lines, keyed by
                ' Cart and ProgramName.
                oSystemtixSqlDataAdapter.Fill(oSystematixData)

                '--- Create the NC file
                For Each oSystematixFileInfoRow As DataRow In oSystematixData.Tables(0).Rows
                    ' Recomputed for every row from the same data path, because the batch and cart
                    ' folders below are appended to it each time.
                    oSystematixFilePath = Path.GetDirectoryName(mRemoveInvalidPathChars(sDataPath))  ' --- Strip invalid file/path characters
                    ' GetExtension keeps the leading dot, so D:\cnc\out.csv gives .csv, which
                    ' every program file receives.
                    oSystematixFileExt = Path.GetExtension(sDataPath)
                    '--- Construct folder structure for file to be built
                    If Not Directory.Exists(oSystematixFilePath) Then
                        Directory.CreateDirectory(oSystematixFilePath)
                    End If
                    ' Adds the batch folder under the base folder, creating it if missing.
                    oSystematixFilePath = Path.Combine(oSystematixFilePath, mRemoveInvalidPathChars(oSystematixFileInfoRow.Item("BatchName")))
                    If Not Directory.Exists(oSystematixFilePath) Then
                        Directory.CreateDirectory(oSystematixFilePath)
                    End If
                    ' Adds the cart folder under the batch folder.
                    oSystematixFilePath = Path.Combine(oSystematixFilePath, mRemoveInvalidPathChars(oSystematixFileInfoRow.Item("Cart")))
                    If Not Directory.Exists(oSystematixFilePath) Then
                        Directory.CreateDirectory(oSystematixFilePath)
                    End If

                    ' With data path D:\cnc\out.csv, BatchName B7, Cart C2 and ProgramName P1, the
                    ' file becomes D:\cnc\B7\C2\P1.csv. Batch and cart pass through
                    ' mRemoveInvalidPathChars, and the program name through
                    ' mRemoveInvalidFileNameChars.
                    oSystematixFileName = Path.Combine(oSystematixFilePath, mRemoveInvalidFileNameChars(oSystematixFileInfoRow.Item("ProgramName")) & oSystematixFileExt)
                    ' A path already written in this call is appended to, while a new one
                    ' overwrites any older file. Two table-0 rows resolving to the same path
                    ' therefore give one overwrite and one append. And evaluates both conditions.
                    If File.Exists(oSystematixFileName) And oFirstFileFound.Contains(oSystematixFileName) Then
                        oSystematixFileStreamWriter = File.AppendText(oSystematixFileName)
                    Else
                        oSystematixFileStreamWriter = New StreamWriter(oSystematixFileName)
                        oFirstFileFound.Add(oSystematixFileName)
                    End If

                    '--- Get all of the program blocks for the currrent file name
                    oAssemblyProgramData = oSystematixData.Tables(1).Clone()
                    ' Rows are matched on Cart and ProgramName together, not on BatchName. Single
                    ' quotes are doubled in both values, so cart C'1 is filtered as Cart = 'C''1'.
                    oSystematixFileInfoRows = oSystematixData.Tables(1).Select("Cart = '" & Replace(CStr(oSystematixFileInfoRow.Item("Cart")), "'", "''") & "' AND ProgramName = '" & Replace(CStr(oSystematixFileInfoRow.Item("ProgramName")), "'", "''") & "'")
                    For Each oRow As DataRow In oSystematixFileInfoRows
                        oAssemblyProgramData.Rows.Add(oRow.ItemArray)
                    Next
                    ' The three key columns are dropped so only program data is written.
                    oAssemblyProgramData.Columns.Remove("BatchName")
                    oAssemblyProgramData.Columns.Remove("Cart")
                    oAssemblyProgramData.Columns.Remove("ProgramName")
                    ' No header line and no quoting of values.
                    RFC4180Writer.WriteDataTable(oAssemblyProgramData, oSystematixFileStreamWriter, False, False)
                    ' Closed before the next row opens another writer.
                    oSystematixFileStreamWriter.Close()
                Next
            Catch ex As Exception
                WriteExceptionLog(ex)
                ' Failures in the fill or the writing are logged and rethrown with the procedure
                ' name, with the original kept as the inner exception. Errors from the setup steps
                ' above, such as Open, propagate unwrapped.
                Throw New Exception("Error on call to stored procedure " & oSystematixFileType & " in method CreateOutputFile", ex)
            Finally
                ' Releases the last writer and the connection whether the loop finished or failed.
                If oSystematixFileStreamWriter IsNot Nothing Then oSystematixFileStreamWriter.Close()
                oCNC_Connection.Close()
            End Try

        End If
        oCNC_Connection.Close()

    End Function

    WriteOnly Property CurrentViewType As ZALDETIA.View.ViewTypes Implements ICreateMachineIntegrationFile.CurrentViewType
        Set(ByVal value As ZALDETIA.View.ViewTypes)
            pCurrentViewType = value
        End Set
    End Property

    ''' <summary>
    ''' Supplies the object used to fetch assembly IDs; set before CreateOutputFile.
    ''' </summary>
    WriteOnly Property DataAccess As BaseDataAccess Implements ICreateMachineIntegrationFile.DataAccess
        Set(ByVal value As BaseDataAccess)
            pDataAccess = value
        End Set
    End Property

    ''' <summary>
    ''' Never assigned in this class, so this and DefaultFileName2 return their initial empty
    ''' values.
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
    ''' CreateOutputFile derives the machine key from this value.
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
