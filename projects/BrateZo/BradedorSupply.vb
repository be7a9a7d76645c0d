' Submits a purchase order to a vendor web service over SOAP. Initialize stores the PO number and
' data access object, and CreateFile later changes promised dates, checks the BrateZo_CanUse
' security setting and asks the user through frmPopUp. On Yes it reads three result sets from one
' stored procedure. The header rows become the order's header parameters, and the detail and
' config rows are grouped by LineID into order lines, each with its own name/value pairs. The
' built order is sent with SubmitOrder, and the outcome is either shown to the user or thrown.
Imports System.ServiceModel
Imports BrateZo.OSWS

Public Class BradedorSupply
    Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile

    Const cErrorEmailFrom As String = "app@company.example"
    Const cErrorEmailRecipient As String = "support@company.example"
    Const cNBSP As String = "&#160;"

    Const cSMTPHost As String = "smtp.company.example"
    Const cSMTPPort As String = "25"
    Const cVendor As String = "18865"

    Dim sDir As String
    ''' <summary>
    ''' Set by Initialize. CreateFile, FileName and the stored procedure parameter all read it, so
    ''' Initialize must run before them.
    ''' </summary>
    Dim sPONumber As String
    Dim sPOLine As String = ""
    Dim sLineNumber As String = ""

    Dim pDataAccess As ZALDETIA.SchedulerNET.BaseDataAccess

    ''' <summary>
    ''' Calls CommonFunctions.loadConfig once, when the object is created and before any other
    ''' member runs.
    ''' </summary>
    Public Sub New()
        CommonFunctions.loadConfig()
    End Sub

    Public Sub CreateFile(FileName As String) Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.CreateFile
        Dim lastPartialWO As String
        Dim frmProm As New frmPopUp()

        ' Runs before the permission check below, so promised dates change even when the method
        ' then returns without doing anything else.
        Call CommonFunctions.ChangePromisedDates(sPONumber)

        Dim lineIndex As Integer
        Dim eResult As DialogResult
        Dim result As Integer, result2 As Integer

        Dim canUse As Boolean
        ' A missing BrateZo_CanUse key, or a value that does not parse as true, stops the method
        ' before any dialog is shown. TryParse leaves canUse False for text such as yes.
        If CommonFunctions.securitySettings.ContainsKey("BrateZo_CanUse") Then
            Boolean.TryParse(CommonFunctions.securitySettings("BrateZo_CanUse").ToLower(), canUse)
            If Not canUse Then
                Return
            End If
        Else
            Return
        End If

        eResult = frmProm.ShowDialog
        frmProm.Dispose()
        ' Cancel leaves at once. Any other result except Yes, such as No, also ends the method
        ' without contacting the service, because the submission block below runs only on Yes.
        If eResult = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        Dim soapBinding As BasicHttpBinding
        Dim endpointAddress As EndpointAddress
        Dim client As OrderSubmissionWebServiceProxyClient

        If eResult = DialogResult.Yes Then

            soapBinding = New BasicHttpBinding()
            endpointAddress = New EndpointAddress(CommonFunctions.configValues("Application.Vendors.18865.WebServiceUrl"))
            client = New OrderSubmissionWebServiceProxyClient(soapBinding, endpointAddress)

            ' Each timeout is applied only when its key exists and parses as an integer, read as
            ' whole seconds: a value of 90 gives a 90-second TimeSpan. Otherwise the binding keeps
            ' its default. The same result variable is reused for all four timeouts.
            If CommonFunctions.configValues.ContainsKey("Application.Vendors.18865.SendTimeout") AndAlso Integer.TryParse(CommonFunctions.configValues("Application.Vendors.18865.SendTimeout"), result) Then
                client.Endpoint.Binding.SendTimeout = New TimeSpan(0, 0, 0, result)
            End If

            If CommonFunctions.configValues.ContainsKey("Application.Vendors.18865.ReceiveTimeout") AndAlso Integer.TryParse(CommonFunctions.configValues("Application.Vendors.18865.ReceiveTimeout"), result) Then
                client.Endpoint.Binding.ReceiveTimeout = New TimeSpan(0, 0, 0, result)
            End If

            If CommonFunctions.configValues.ContainsKey("Application.Vendors.18865.OpenTimeout") AndAlso Integer.TryParse(CommonFunctions.configValues("Application.Vendors.18865.OpenTimeout"), result) Then
                client.Endpoint.Binding.OpenTimeout = New TimeSpan(0, 0, 0, result)
            End If

            If CommonFunctions.configValues.ContainsKey("Application.Vendors.18865.CloseTimeout") AndAlso Integer.TryParse(CommonFunctions.configValues("Application.Vendors.18865.CloseTimeout"), result) Then
                client.Endpoint.Binding.CloseTimeout = New TimeSpan(0, 0, 0, result)
            End If

            Try
                Dim bDataExists As Boolean = False
                Using conn As New SqlClient.SqlConnection(CommonFunctions.getMilenixConnectionString)
                Dim comm As New SqlClient.SqlCommand
                Dim dsData As New DataSet
                Dim daAdapter As SqlClient.SqlDataAdapter

                conn.Open()

                comm.CommandText = "[FENMERO].[POEDI_Get-EDIData]"
                comm.CommandType = CommandType.StoredProcedure
                comm.CommandTimeout = 300
                comm.Connection = conn
                comm.Parameters.AddWithValue("@PONumber", sPONumber)

                daAdapter = New SqlClient.SqlDataAdapter(comm)
                ' Filling with the name Header makes ADO.NET name the first result set Header and
                ' the next ones Header1 and Header2. These mappings rename the second set to
                ' Detail and the third to Config.
                daAdapter.TableMappings.Add("Header1", "Detail")
                daAdapter.TableMappings.Add("Header2", "Config")
                daAdapter.Fill(dsData, "Header")
                ' Nothing is submitted and no message appears unless both the header and detail
                ' sets have rows; the Config set may be empty. Every row in each set supplies one
                ' Name/Value pair.
                If dsData.Tables("Header").Rows.Count > 0 And dsData.Tables("Detail").Rows.Count > 0 Then
                    bDataExists = True

                    Dim order As New Order()

                    ' Starts with one slot. ReDim Preserve below grows the array to lineIndex+1
                    ' entries as lines are added, so the first line fills index 0.
                    Dim orderLines() As OrderLine = New OrderLine(0) {}

                    Dim parameters As New List(Of NvParameter)

                    For Each row As DataRow In dsData.Tables("Header").Rows
                        AddParameter(parameters, row("Name").ToString(), row("Value").ToString())
                    Next

                    order.HeaderParameters = parameters.ToArray()

                    lineIndex = 0
                    Dim orderLine As Object = New OrderLine()
                    Dim lineParameters As New List(Of NvParameter)
                    lastPartialWO = String.Empty

                    For result2 = 0 To dsData.Tables("Detail").Rows.Count - 1
                        Dim row As DataRow = dsData.Tables("Detail").Rows(result2)
                        ' A new order line is built only when this row's LineID differs from that
                        ' of the last line built. The Select then collects every Detail row with
                        ' that LineID. Example: LineIDs A, A, B give two lines, A with two
                        ' parameters and B with one.
                        If row("LineID").ToString() <> lastPartialWO Then
                            orderLine = New OrderLine()
                            ' The same list is cleared and reused for each line. ToArray below
                            ' copies its contents into a new array, so clearing it does not change
                            ' lines already built.
                            lineParameters.Clear()

                            Dim rowParameters As DataRow() = dsData.Tables("Detail").[Select](String.Format("LineID = '{0}'", row("LineID")))
                            For Each rowParameter As DataRow In rowParameters
                                AddParameter(lineParameters, rowParameter("Name").ToString(), rowParameter("Value").ToString())
                            Next

                            orderLine.LineParameters = lineParameters.ToArray()

                            Dim configParameters As New List(Of NvParameter)
                            ' Config rows are matched to the line by the same LineID, so a line
                            ' with no config rows gets an empty array.
                            Dim rowConfigs As DataRow() = dsData.Tables("Config").[Select](String.Format("LineID = '{0}'", row("LineID").ToString()))
                            For Each rowConfig As DataRow In rowConfigs
                                AddParameter(configParameters, rowConfig("Name").ToString(), rowConfig("Value").ToString())
                            Next

                            orderLine.ConfigParameters = configParameters.ToArray()

                            ReDim Preserve orderLines(lineIndex)
                            orderLines(lineIndex) = orderLine

                            lineIndex += 1
                            lastPartialWO = row("LineID").ToString
                        End If
                    Next

                    order.Lines = orderLines

                    ' sPONumber is passed alongside the order as the second argument.
                    Dim result3 As OrderSubmissionResult = client.SubmitOrder(order, _
                                     sPONumber)

                    If result3.Successful Then
                        MsgBox(result3.OrderNumber & " created.", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Bradedor Supply order created")
                    Else
                        ' A failed submission raises an exception whose inner exception carries
                        ' the service's message. It reaches the caller through the Catch below.
                        Throw New Exception("Failed to create Bradedor Supply order", New Exception(result3.Message))
                    End If
                End If

                conn.Close()
                End Using
            Catch ex As Exception
                Throw ex
            Finally
                ' A faulted WCF client cannot be closed normally, so it is aborted; otherwise
                ' Close ends the channel. This runs whether the submission succeeded or threw.
                If client.State = CommunicationState.Faulted Then
                    client.Abort()
                Else
                    client.Close()
                End If

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Wraps one name/value pair in an NvParameter and appends it, so the list keeps the order in
    ''' which the rows were read.
    ''' </summary>
    Public Sub AddParameter(ByVal parameters As List(Of NvParameter), ByVal name As String, ByVal value As String)
        Dim parameter As New NvParameter()

        parameter.Name = name
        parameter.Value = value
        parameters.Add(parameter)
    End Sub

    ''' <summary>
    ''' Always reports True, whatever the PO's data.
    ''' </summary>
    Public Function DataExists() As Boolean Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.DataExists
        Return True
    End Function

    ''' <summary>
    ''' Example: PO number 4512 gives PO4512.
    ''' </summary>
    Public Function FileName() As String Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.FileName
        Return "PO" & sPONumber
    End Function

    ''' <summary>
    ''' Must run before CreateFile. It stores the data access object, PO number and directory in
    ''' fields, then calls GetUserSettings with the current user's name.
    ''' </summary>
    Public Sub Initialize(dataAccess As ZALDETIA.SchedulerNET.BaseDataAccess, PONumber As String, sDirectory As String) Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.Initialize
        pDataAccess = dataAccess
        sPONumber = PONumber
        sDir = sDirectory

        CommonFunctions.GetUserSettings(pDataAccess.User.UserName)
    End Sub

End Class
