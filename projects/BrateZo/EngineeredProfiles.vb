' Builds an XML purchase-order file for the vendor with code cVendor and sends it by FTP, after
' first updating promised dates for the order. Initialize must run before CreateFile, because it
' stores the PO number that CreateFile, FileName and the date update read. CreateFile checks the
' BrateZo_CanUse permission and asks the user through a popup. It then streams the stored
' procedure's rows into a Recordset/R1 XML document in the vendor's archive folder, and uploads
' that file only when the query returned rows.
Imports ZALDETIA.SchedulerNET
Imports System.IO
Imports System.Net.Mail
Imports System.Xml
Imports CommonLibrary.DataConnections

Public Class EngineeredProfiles
    Implements IPuchaseOrderIntegrationFile

    Private Const cErrorEmailFrom As String = "edi-app@company.example"
    Private Const cErrorEmailRecipient As String = "edi-support@company.example"
    Private Const cNBSP As String = "&#160;"
    Private Const cSMTPHost As String = "mailhost.example"
    Private Const cSMTPPort As String = "25"
    ''' <summary>
    ''' Vendor code that selects both the archive folder and the FTP destination for this class.
    ''' </summary>
    Private Const cVendor As String = "99221"

    Private sDir As String
    Private sPONumber As String
    Private sPOLine As String = ""
    Private sLineNumber As String = ""
    Private pDataAccess As BaseDataAccess


    Public Sub CreateFile(FileName As String) Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.CreateFile
        Dim frmPop As frmPopUp = New frmPopUp()
        ' Runs before the permission check and the prompt, so promised dates are updated even when
        ' the user lacks permission or cancels.
        ChangePromisedDates(sPONumber)

        ' The method continues only when the BrateZo_CanUse setting exists and parses as true. A
        ' missing key, "false" or unparsable text such as "yes" leaves canUse False and returns.
        If (CommonFunctions.securitySettings.ContainsKey("BrateZo_CanUse")) Then
            Dim canUse As Boolean
            Boolean.TryParse(CommonFunctions.securitySettings("BrateZo_CanUse").ToLower, canUse)

            If (canUse = False) Then
                Return
            End If
        Else
            Return
        End If
        ' Only a Yes result builds the file. Cancel returns early, and any other result falls past
        ' the If below without output.
        Dim result = frmPop.ShowDialog()
        frmPop.Dispose()

        If result = vbCancel Then
            Return
        End If

        If result = vbYes Then
            ' Called before the writer is created, since sArchiveFileName and sVendorFileName are
            ' used for the local path and the FTP upload right after it.
            GetFileNames(FileName, ".xml")
            Dim hasData As Boolean = False
            Dim cn As New SqlClient.SqlConnection(getMilenixConnectionString)
            Dim cmd As New SqlClient.SqlCommand
            Dim dr As SqlClient.SqlDataReader
            Dim xmlSettings As XmlWriterSettings = New XmlWriterSettings()
            xmlSettings.Indent = True

            Try
            ' Creating the writer creates the archive file before the query runs. An empty result
            ' still leaves a file holding only an empty Recordset root, and that file is not
            ' uploaded.
            Using writer As XmlWriter = XmlWriter.Create(Path.Combine(GetArchiveFilePath(cVendor), sArchiveFileName), xmlSettings)

                writer.WriteStartDocument()
                writer.WriteStartElement("Recordset")
                cn.Open()
                cmd.CommandText = "[FENMERO].[POEDI_Get-EDIData]"
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = 300
                cmd.Connection = cn
                cmd.Parameters.AddWithValue("@PONumber", sPONumber)
                cmd.Parameters.AddWithValue("Results", "")
                cmd.Parameters("Results").Direction = ParameterDirection.ReturnValue
                dr = cmd.ExecuteReader()
                While (dr.Read())
                    ' As in FrontLine: LIM 7 with LineNumber 2 gives "007-2"; an empty LIM gives "".
                    If dr("LIM").ToString <> Nothing Then
                        sLineNumber = dr("LIM").ToString.PadLeft(3, "0") + "-" + dr("LineNumber").ToString
                    Else
                        sLineNumber = ""
                    End If
                    writer.WriteStartElement("R1") 'Required element set for XML import template
                    writer.WriteElementString("PurchaseOrderNumber", dr("PurchaseOrderNumber").ToString)
                    writer.WriteElementString("PurchaseOrderLine", dr("PurchaseOrderLine").ToString)
                    writer.WriteElementString("SalesOrderNumber", dr("SalesOrderNumber").ToString)
                    writer.WriteElementString("SalesOrderLine", sLineNumber)
                    writer.WriteElementString("WorkOrderNumber", dr("WorkOrderNumber").ToString)
                    writer.WriteElementString("PartNumber", dr("PartNumber").ToString)
                    writer.WriteElementString("PartDescription", dr("PartDescription").ToString)
                    writer.WriteElementString("UnitOfMeasure", dr("UnitOfMeasure").ToString)
                    writer.WriteElementString("RequiredQuantity", dr("RequiredQuantity").ToString)
                    writer.WriteElementString("Price", dr("Price").ToString)
                    writer.WriteElementString("DueDate", dr("DueDate").ToString)
                    writer.WriteEndElement() 'End R1 element
                End While

                writer.WriteEndElement() 'Close recordset
                writer.WriteEndDocument()

                ' HasRows still reports after the loop whether the result had any rows, so hasData
                ' is True exactly when at least one R1 was written.
                If dr.HasRows Then
                    hasData = True
                End If
            End Using
            Finally
                ' Runs even when the query or the XML write throws; the exception still reaches
                ' the caller and no upload happens.
                cn.Close()
            End Try
            'FTP's to  Engineered Profiles
            If hasData Then
                FTPFile(cVendor, sArchiveFileName, sVendorFileName, False)
            End If
        End If
    End Sub

    Public Function DataExists() As Boolean Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.DataExists
        ' Always True; whether anything is sent is decided inside CreateFile from the query
        ' result.
        Return True
    End Function


    Public Function FileName() As String Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.FileName
        ' PO number "4512" gives "PO4512". Before Initialize the number is Nothing and the result
        ' is just "PO".
        Return "PO" + sPONumber
    End Function


    Public Sub Initialize(ByVal dataAccess As ZALDETIA.SchedulerNET.BaseDataAccess, ByVal PONumber As String, ByVal sDirectory As String) Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.Initialize
        pDataAccess = dataAccess
        sPONumber = PONumber
        sDir = sDirectory
        GetUserSettings(pDataAccess.User.UserName)
    End Sub

    Public Sub New()
        loadConfig()
    End Sub

End Class
