' Exports a purchase order's lines to an indented XML file in the vendor's archive folder and
' uploads it by FTP. Initialize stores the PO number. CreateFile then rounds fractional
' quantities, changes promised dates, checks the BrateZo_CanUse setting and asks the user through
' frmPopUp. On Yes it resolves the file names and writes one R1 element per stored procedure row
' under a Recordset root. The file is sent only when the procedure returned rows.
Imports System.IO
Imports System.Xml
Public Class Crystal
    Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile

    Const cErrorEmailFrom As String = "app@company.example"
    Const cErrorEmailRecipient As String = "support@company.example"
    Const cNBSP As String = "&#160;"

    Const cSMTPHost As String = "smtp.company.example"
    Const cSMTPPort As String = "25"
    Const cVendor As String = "11710"

    Dim sDir As String
    ''' <summary>
    ''' Set by Initialize and used as the stored procedure parameter and in FileName, so Initialize
    ''' must run first.
    ''' </summary>
    Dim sPONumber As String
    Dim sPOLine As String = ""
    ''' <summary>
    ''' Holds the formatted sales order line of the row being written and is reassigned for every
    ''' row.
    ''' </summary>
    Dim sLineNumber As String = ""

    Dim pDataAccess As ZALDETIA.SchedulerNET.BaseDataAccess

    Public Sub New()
        CommonFunctions.loadConfig()
    End Sub

    Public Sub CreateFile(FileName As String) Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.CreateFile
        Dim frmProm As New frmPopUp
        Dim frmMB As New frmMillBranchPrompt
        Dim eResult As DialogResult
        Dim xXML As System.Xml.XmlWriter
        Dim dreader As SqlClient.SqlDataReader

        ' Quantity rounding and date changes both run before the permission check, so they happen
        ' even when the method then returns early.
        Call CommonFunctions.RoundUpFractionalQuantities(sPONumber)
        Call CommonFunctions.ChangePromisedDates(sPONumber)

        ' A missing key, or a value that does not parse as true, ends the method before the dialog
        ' appears.
        If CommonFunctions.securitySettings.ContainsKey("BrateZo_CanUse") Then
            Dim canUse As Boolean
            Boolean.TryParse(CommonFunctions.securitySettings("BrateZo_CanUse").ToLower(), canUse)
            If Not canUse Then
                Return
            End If
        Else
            Return
        End If

        eResult = frmProm.ShowDialog
        frmProm.Dispose()
        frmMB.Dispose()
        ' Cancel leaves at once, and only Yes produces a file; any other result ends the method.
        If eResult = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        If eResult = DialogResult.Yes Then

            ' Called with the file name and .xml before CommonFunctions.sArchiveFileName and
            ' sVendorFileName are read below for the archive path and the upload.
            Call CommonFunctions.GetFileNames(FileName, ".xml")

            Dim bDataExists As Boolean = False
            Dim conn As New SqlClient.SqlConnection(CommonFunctions.getMilenixConnectionString)
            Dim comm As New SqlClient.SqlCommand
            Dim xXMLSettings As New XmlWriterSettings

            xXMLSettings.Indent = True

            ' The writer is created before the Try, so the file exists in the archive folder even
            ' if the query later fails; the Finally disposes it.
            xXML = XmlWriter.Create(Path.Combine(CommonFunctions.GetArchiveFilePath(cVendor), CommonFunctions.sArchiveFileName), xXMLSettings)

            Try

                xXML.WriteStartDocument()
                xXML.WriteStartElement("Recordset")
                conn.Open()

                comm.CommandText = "[FENMERO].[POEDI_Get-EDIData]"
                comm.CommandType = CommandType.StoredProcedure
                comm.CommandTimeout = 300
                comm.Connection = conn
                comm.Parameters.AddWithValue("@PONumber", sPONumber)
                ' Adds a return-value parameter named Results, which is not read after execution.
                comm.Parameters.AddWithValue("Results", "")
                comm.Parameters("Results").Direction = ParameterDirection.ReturnValue

                dreader = comm.ExecuteReader
                While dreader.Read
                    ' In VB, comparing a string with Nothing compares it with the empty string, so
                    ' an empty or null LIM gives an empty SalesOrderLine. Otherwise LIM is padded
                    ' to three digits: LIM 7 and LineNumber 2 give 007-2.
                    If dreader.Item("LIM").ToString <> Nothing Then
                        sLineNumber = dreader.Item("LIM").ToString.PadLeft(3, "0"c) & "-" & dreader.Item("LineNumber").ToString
                    Else
                        sLineNumber = ""
                    End If
                    ' Each reader row becomes one R1 element whose children follow this fixed
                    ' order, with each value written as the column's text.
                    xXML.WriteStartElement("R1")
                    xXML.WriteElementString("PurchaseOrderNumber", dreader.Item("PurchaseOrderNumber").ToString)
                    xXML.WriteElementString("PurchaseOrderLine", dreader.Item("PurchaseOrderLine").ToString)
                    xXML.WriteElementString("SalesOrderNumber", dreader.Item("SalesOrderNumber").ToString)
                    xXML.WriteElementString("SalesOrderLine", sLineNumber)
                    xXML.WriteElementString("WorkOrderNumber", dreader.Item("WorkOrderNumber").ToString)
                    xXML.WriteElementString("PartNumber", dreader.Item("PartNumber").ToString)
                    xXML.WriteElementString("PartDescription", dreader.Item("PartDescription").ToString)
                    xXML.WriteElementString("UnitOfMeasure", dreader.Item("UnitOfMeasure").ToString)
                    xXML.WriteElementString("PartSequenceNumber", dreader.Item("PartSequenceNumber").ToString)
                    xXML.WriteElementString("Color", dreader.Item("Color").ToString)
                    xXML.WriteElementString("Profile", dreader.Item("Profile").ToString)
                    xXML.WriteElementString("Length", dreader.Item("Length").ToString)
                    xXML.WriteElementString("Angle1", dreader.Item("Angle1").ToString)
                    xXML.WriteElementString("Angle2", dreader.Item("Angle2").ToString)
                    xXML.WriteElementString("LockStrike", dreader.Item("LockStrike").ToString)
                    xXML.WriteElementString("HingeType", dreader.Item("HingeType").ToString)
                    xXML.WriteElementString("HingeSetup", dreader.Item("HingeSetup").ToString)
                    xXML.WriteElementString("Destination", dreader.Item("Destination").ToString)
                    xXML.WriteElementString("Product", dreader.Item("Product").ToString)
                    xXML.WriteElementString("Cart", dreader.Item("Cart").ToString)
                    xXML.WriteElementString("Slot", dreader.Item("Slot").ToString)
                    xXML.WriteElementString("RequiredQuantity", dreader.Item("RequiredQuantity").ToString)
                    xXML.WriteElementString("Price", dreader.Item("Price").ToString)
                    xXML.WriteElementString("DueDate", dreader.Item("DueDate").ToString)
                    xXML.WriteElementString("ReworkReason", dreader.Item("ReworkReason").ToString)
                    xXML.WriteElementString("Rush", dreader.Item("Rush").ToString)
                    xXML.WriteElementString("SillType", dreader.Item("SillType").ToString)
                    xXML.WriteElementString("ThreePointStrikePlatePunchLocation", dreader.Item("ThreePointStrikePlatePunchLocation").ToString)
                    xXML.WriteElementString("LabelPartNumber", dreader.Item("LabelPartNumber").ToString)
                    xXML.WriteElementString("CutToLength", dreader.Item("CutToLength").ToString)
                    xXML.WriteElementString("BarcodeText", dreader.Item("BarcodeText").ToString)
                    xXML.WriteElementString("NoCharge", dreader.Item("NoCharge").ToString)
                    xXML.WriteElementString("OriginalPO", dreader.Item("OriginalPO").ToString)
                    xXML.WriteEndElement()
                End While
                ' Closes the Recordset root. With no rows, the file still holds an empty Recordset
                ' element.
                xXML.WriteEndElement()
                xXML.WriteEndDocument()


                ' HasRows is read while the reader is still open, and this flag decides whether
                ' the file is uploaded.
                If dreader.HasRows Then bDataExists = True

            Finally
                If xXML IsNot Nothing Then
                    ' Disposing the writer flushes and closes the file before the upload below
                    ' reads it.
                    DirectCast(xXML, IDisposable).Dispose()
                End If
                If dreader IsNot Nothing Then
                    dreader.Close()
                End If
                conn.Close()
            End Try

            ' The upload runs only after Finally has closed the file, reader and connection. With
            ' no rows, the archive file stays on disk but is not sent.
            If bDataExists = True Then
                CommonFunctions.FTPFile(cVendor, CommonFunctions.sArchiveFileName, CommonFunctions.sVendorFileName, False)
            End If
        End If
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
    ''' Must run before CreateFile. It stores the data access object, PO number and directory, then
    ''' calls GetUserSettings with the current user's name.
    ''' </summary>
    Public Sub Initialize(dataAccess As ZALDETIA.SchedulerNET.BaseDataAccess, PONumber As String, sDirectory As String) Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.Initialize
        pDataAccess = dataAccess
        sPONumber = PONumber
        sDir = sDirectory

        CommonFunctions.GetUserSettings(pDataAccess.User.UserName)
    End Sub

End Class
