' Writes saw cutting files for one batch and machine, for a scheduler that drives this class
' through its integration interface. The host first sets the data access object, the view type and
' OutputFilePath1 through the properties, then calls the parameter-object CreateOutputFile. That
' method derives a machine key from OutputFilePath1 and maps it to a configured base path. It then
' runs a stored procedure with the batch, machine and key. For each returned row it builds a
' folder tree under that base path and writes one fixed-width record into the row's named file.
Option Infer On

Imports System.IO
Imports ZALDETIA.SchedulerNET

Public Class ManawaSawSturtz
    Implements ZALDETIA.SchedulerNET.ICreateMachineIntegrationFile

    Private pConfigXML As System.Xml.XmlNode
    Private pCurrentViewType As ZALDETIA.View.ViewTypes
    Private pDataAccess As ZALDETIA.SchedulerNET.BaseDataAccess
    ''' <summary>
    ''' Nothing in this class assigns the default file names, so both properties return the empty
    ''' string they start with.
    ''' </summary>
    Private pDefaultFileName1 As String = ""
    Private pDefaultFileName2 As String = ""
    Private pOutputFilePath1 As String = ""
    Private pOutputFilePath2 As String = ""
    Private pScheduleNumber As String
    Private pScheduleTitle As String
    Private pUseView As Boolean

#Region "Interface - ZALDETIA.SchedulerNET.ICreateMachineIntegrationFile"
    Public WriteOnly Property ConfigXML As System.Xml.XmlNode Implements ICreateMachineIntegrationFile.ConfigXML
        Set(value As System.Xml.XmlNode)
            pConfigXML = value
        End Set
    End Property

    Public Function CreateOutputFile(WorkOrderID As Integer,
                                     AssemblySequenceIDs As String) As Boolean _
                                     Implements ICreateMachineIntegrationFile.CreateOutputFile
        ' This overload always throws, so callers must use the overload that takes
        ' CreateOutputFileParameters.
        Throw New Exception("This integration does not implement Public Function CreateOutputFile(ByVal WorkOrderID As Integer, ByVal AssemblySequenceIDs As String) As Boolean")
    End Function

    Public Function CreateOutputFile(parameters As CreateOutputFileParameters) As Boolean _
        Implements ICreateMachineIntegrationFile.CreateOutputFile
        '/********************************************************************************
        '*   CreateOutputFile()
        '*
        '* PARAMETERS:	oViewData, ODBCConnection
        '*              BatchID
        '*              MachineID
        '* RETURNS:     True for success, False on error
        '*
        '* DESCRIPTION: This is called by the Scheduler to create machine files.
        '*              For every batch created, this is called for each machine for each batch.
        '*              The data for the batch order is passed in along with the batch
        '*              identifier for the report.
        '*
        '************************************************************************/

        'ODBC Variables
        Dim success As Boolean
        ' Holds the full path of each file opened during this call. A path already listed is
        ' appended to, while a path not yet listed is created fresh, which replaces any file left
        ' by an earlier run the first time that path appears in this run.
        Dim batchOrders As ArrayList = New ArrayList
        Dim uniqueBatchOrders As List(Of AssemblyBatch)
        Dim dblDepth As Double
        Dim dblWidth As Double
        Dim dblLength As Double
        Dim cn As New SqlClient.SqlConnection(mGetMilenixConnectionString)
        Dim cm As New SqlClient.SqlCommand
        Dim rsData As SqlClient.SqlDataReader

        Dim strFileName As String

        'Output File Variable
        Dim HTFile As StreamWriter

        Dim oViewData As List(Of String)
        Dim oBatchID As Integer
        Dim oMachineID As Integer
        Dim oScheduleID As Integer
        Dim strMachineKey As String

        'Stored Procedure Variables
        Dim strSQL As String = ""
        Dim strMachinePath As String = ""

        oViewData = parameters.ViewData
        oBatchID = parameters.BatchID
        oMachineID = parameters.MachineID
        oScheduleID = parameters.ScheduleID
        WriteDebugLog("CreateMachineFile", "========== ROUTINE START ManawaSawSturtz ==========")
        WriteDebugLog("CreateMachineFile", "ScheduleID = " & oScheduleID.ToString & ", oViewData.Count = " & oViewData.Count.ToString & ", OutputFilePath1.value = " & OutputFilePath1)

        'Add machine integration specific code here.
        'Get Machine Details, Set File Name and Sproc
        strSQL = getMilenixSproc()
        ' getMachineKey takes the file name without its extension, drops its first two characters
        ' and keeps the text before "~~". For example "C:\out\XXSAW1~~A.txt" gives "XXSAW1~~A",
        ' then "SAW1~~A", then "SAW1". Any failure gives "". getMachinePath then reads
        ' "Application.Machines.SAW1.MachinePath" from the configuration, or "" if that key is
        ' absent.
        strMachineKey = getMachineKey(OutputFilePath1)
        strMachinePath = getMachinePath(strMachineKey)

        batchOrders.Clear()

        'If view data exists - convert viewData into batch order data 
        If oViewData.Count > 0 Then

            'get assembly batches from view
            uniqueBatchOrders = pDataAccess.GetAssemblyIDsForMachineAndBatch(oBatchID,
                                                                             oMachineID,
                                                                             oViewData,
                                                                             pCurrentViewType)

            'Begin ODBC Connection
            cn.Open()

            With cm
                .CommandText = strSQL
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = 300 '5 minute timeout - instead of 30 seconds
                .Connection = cn

                'Input Parameters for Stored Procedure
                .Parameters.AddWithValue("@BatchID", oBatchID)
                .Parameters.AddWithValue("@MachineID", oMachineID)
                .Parameters.AddWithValue("@MachineKey", strMachineKey)
                .Parameters.AddWithValue("Results", "")
                .Parameters("Results").Direction = ParameterDirection.ReturnValue
                WriteDebugLog("CreateMachineFile", "@BatchID = " & oBatchID.ToString & " @MachineID = " & oMachineID.ToString & " @MachineKey = " & strMachineKey)

                Try
                    rsData = .ExecuteReader
                    While rsData.Read
                        ' Only the directory part of the configured machine path is used. For
                        ' example "D:\Saw\out.txt" becomes "D:\Saw", under which a batch-number
                        ' folder and then a sequence-cart folder are created when missing.
                        Dim filePath As String = Path.GetDirectoryName(mRemoveInvalidPathChars(strMachinePath))
                        If Not Directory.Exists(filePath) Then Directory.CreateDirectory(filePath)
                        filePath = Path.Combine(filePath, mRemoveInvalidPathChars(CStr(rsData("BatchNumber"))))
                        If Not Directory.Exists(filePath) Then Directory.CreateDirectory(filePath)
                        ' Takes characters 2 to 4 of ProductSequence and appends the cart. For
                        ' example "A123456" with MasterCart "7" gives Left "A123", then Right
                        ' "123", then "123-7".
                        filePath = Path.Combine(filePath, mRemoveInvalidPathChars(CStr(Right(Left(rsData("ProductSequence"), 4), 3) & "-" & rsData("MasterCart"))))
                        If Not Directory.Exists(filePath) Then Directory.CreateDirectory(filePath)
                        strFileName = Path.Combine(filePath, mRemoveInvalidFileNameChars(CStr(rsData("EDISawFileName"))))

                        ' VB's And evaluates both conditions. Appending requires the file to exist
                        ' on disk and also to have been created earlier in this same call.
                        If File.Exists(strFileName) And batchOrders.Contains(strFileName) Then
                            'Add output to existing file 
                            HTFile = File.AppendText(strFileName)
                        Else
                            'Create the output file for the Machine
                            HTFile = New StreamWriter(strFileName)
                            'add filename to batchOrder arraylist as list of created output files
                            batchOrders.Add(strFileName)
                        End If
                        ' A value that fails to parse leaves the variable at 0.
                        Double.TryParse(rsData("EDICutLength"), dblLength)
                        Double.TryParse(rsData("ROWidth"), dblWidth)
                        Double.TryParse(rsData("ROHeight"), dblDepth)

                        ' Record layout: "K" with the quote number and line number zero-padded to
                        ' 7 and 3 digits, keeping the rightmost digits; "P" with the process code
                        ' padded or cut to 5; "T" with the color cut to 2; "N" with cart and bin
                        ' at 2 digits each; "A" with the quantity at 3 digits; "C" followed by 10
                        ' spaces; "H" and "W" with depth and width in hundredths; then "F0". For
                        ' example a depth of 12.5 gives 1250, written "01250". PadLeft never
                        ' truncates, so values of 1000 or more widen the field.
                        HTFile.WriteLine("K" & Right(rsData("QuoteNumber").ToString.PadLeft(7, "0"), 7) & Right(rsData("LineNumber").ToString.PadLeft(3, "0"), 3) & "P" & Left(rsData("EDISawProcessCode").ToString.PadRight(5), 5) & "T" & Left(rsData("EDIColorCode").ToString.PadRight(2), 2) & "N" & Right(rsData("MasterCart").ToString.PadLeft(2, "0"), 2) & Right(rsData("MasterBin").ToString.PadLeft(2, "0"), 2) & "A" & Right(rsData("EDIQuantity").toString.PadLeft(3, "0"), 3) & "C".PadRight(11) & "H" & (Math.Round(dblDepth, 2) * 100).toString.PadLeft(5, "0") & "W" & (Math.Round(dblWidth, 2) * 100).toString.PadLeft(5, "0") & "F0")
                        ' Closing after every row lets the next row that targets the same file
                        ' reopen it for appending.
                        HTFile.Close()
                    End While
                    ' Reached only after every row has been written.
                    success = True
                Catch ex As Exception
                    WriteExceptionLog(ex)
                    ' The exception is logged, then wrapped and rethrown, so the caller gets an
                    ' exception rather than a False result.
                    Throw New Exception("Error on call to stored procedure " & strSQL & " in method CreateOutputFile", ex)
                Finally
                    ' The writer may already have been closed inside the loop; closing it again
                    ' has no further effect.
                    If HTFile IsNot Nothing Then HTFile.Close()
                    If rsData IsNot Nothing Then rsData.Close()
                    cn.Close()
                End Try
            End With
        End If

        'End ODBC Connection
        cn.Close()
        ' Returns False without running the procedure when ViewData is empty.
        Return success
    End Function

    Public WriteOnly Property CurrentViewType As ZALDETIA.View.ViewTypes Implements ICreateMachineIntegrationFile.CurrentViewType
        Set(value As ZALDETIA.View.ViewTypes)
            pCurrentViewType = value
        End Set
    End Property

    Public WriteOnly Property DataAccess As ZALDETIA.SchedulerNET.BaseDataAccess Implements ICreateMachineIntegrationFile.DataAccess
        Set(value As ZALDETIA.SchedulerNET.BaseDataAccess)
            pDataAccess = value
        End Set
    End Property

    Public ReadOnly Property DefaultFileName1 As String Implements ICreateMachineIntegrationFile.DefaultFileName1
        Get
            Return pDefaultFileName1
        End Get
    End Property

    Public ReadOnly Property DefaultFileName2 As String Implements ICreateMachineIntegrationFile.DefaultFileName2
        Get
            Return pDefaultFileName2
        End Get
    End Property

    ''' <summary>
    ''' This is the only path property the class reads back, because the machine key is derived from
    ''' it.
    ''' </summary>
    Public Property OutputFilePath1 As String Implements ICreateMachineIntegrationFile.OutputFilePath1
        Get
            Return pOutputFilePath1
        End Get
        Set(value As String)
            pOutputFilePath1 = value
        End Set
    End Property

    Public WriteOnly Property OutputFilePath2 As String Implements ICreateMachineIntegrationFile.OutputFilePath2
        Set(value As String)
            pOutputFilePath2 = value
        End Set
    End Property

    Public WriteOnly Property UseView As Boolean Implements ICreateMachineIntegrationFile.UseView
        Set(value As Boolean)
            pUseView = value
        End Set
    End Property

#End Region

End Class
