' Exports one purchase order as an XML Recordset file for the vendor code in cVendor. The host
' calls New, which loads configuration, then Initialize, which stores the PO number and loads the
' user's settings, then CreateFile. CreateFile adjusts the order's fractional quantities and
' promised dates, checks the BrateZo_CanUse setting and asks the user through a modal pop-up. On
' Yes it writes one R1 element per row returned by FENMERO.POEDI_Get-EDIData into the vendor's
' archive folder, and uploads that file only when rows came back.
Imports ZALDETIA.SchedulerNET
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.IO
Imports System.Xml
Imports CommonFunctions
Imports User
Imports Scheduler.Interface.DriveInterface
Imports System.Windows.Forms.DialogResult
Imports System.ServiceModel
Imports System.Windows.Forms

Public Class Linetec
    Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile

    Const cErrorEmailFrom As String = "wtsapp@company.example"
    Const cErrorEmailRecipient As String = "edi.support@company.example"
    Const cNBSP As String = "&#160;"
    Const cSMTPHost As String = "mail.company.example"
    Const cSMTPPort As String = "25"
    ''' <summary>
    ''' cVendor chooses both the archive folder and the FTP target for every file this class writes.
    ''' </summary>
    Const cVendor As String = "14320"

    Dim sDir As String
    ''' <summary>
    ''' Nothing until Initialize runs, and CreateFile, FileName and the stored procedure all read
    ''' it, so Initialize has to come first.
    ''' </summary>
    Dim sPONumber As String
    Dim sPOLine As String = ""
    ''' <summary>
    ''' Holds the composed SalesOrderLine of the current row; as a field it keeps the last row's
    ''' value after CreateFile returns.
    ''' </summary>
    Dim sLineNumber As String = ""
    Dim pDataAccess As BaseDataAccess

    Public Sub New()
        loadConfig()
    End Sub

    ''' <summary>
    ''' The quantity and date changes run before the permission check and the dialog, so they are
    ''' applied even when the call then exits without writing a file.
    ''' </summary>
    Public Sub CreateFile(ByVal FileName As String) Implements IPuchaseOrderIntegrationFile.CreateFile
        Dim frmP As New frmPopUp
        Dim frmBranch As New frmMillBranchPrompt
        Dim dResult As DialogResult

        RoundUpFractionalQuantities(sPONumber)
        ChangePromisedDates(sPONumber)

        ' Only a value that Boolean.TryParse reads as true lets the export continue; a missing
        ' key, false or unparseable text ends the call with nothing written.
        If securitySettings.ContainsKey("BrateZo_CanUse") Then
            Dim bCanUse As Boolean
            Boolean.TryParse(securitySettings("BrateZo_CanUse").ToLower, bCanUse)

            If Not bCanUse Then
                Exit Sub
            End If
        Else
            Exit Sub
        End If

        ' Only Yes writes and uploads. Cancel exits at once, and any other result such as No
        ' matches neither check, so it also ends without a file.
        dResult = frmP.ShowDialog()
        frmP.Dispose()
        frmBranch.Dispose()


        If dResult = Windows.Forms.DialogResult.Cancel Then Exit Sub

        If dResult = Windows.Forms.DialogResult.Yes Then
            ' Runs before the writer opens; the archive path and the FTPFile call below read
            ' CommonFunctions.sArchiveFileName and sVendorFileName after it.
            GetFileNames(FileName, ".xml")

            Dim bHasData As Boolean = False
            Using conn As New SqlConnection(getMilenixConnectionString)
            Dim cmdRun As New SqlCommand

            Dim xmlWriterSettings As New System.Xml.XmlWriterSettings
            xmlWriterSettings.Indent = True
            ' The file is created, or overwritten, before the query runs, so a PO with no rows
            ' still leaves a file holding an empty Recordset.
            Using objw As XmlWriter = System.Xml.XmlWriter.Create(System.IO.Path.Combine(CommonFunctions.GetArchiveFilePath(cVendor), CommonFunctions.sArchiveFileName), xmlWriterSettings)
                objw.WriteStartDocument()
                objw.WriteStartElement("Recordset")
                conn.Open()
                ' Create the data set for all Detail Lines
                cmdRun.CommandText = "[FENMERO].[POEDI_Get-EDIData]"
                cmdRun.CommandType = CommandType.StoredProcedure
                ' Five minutes instead of the default thirty seconds.
                cmdRun.CommandTimeout = 300
                cmdRun.Connection = conn
                cmdRun.Parameters.AddWithValue("@PONumber", sPONumber)
                cmdRun.Parameters.AddWithValue("Results", "")
                cmdRun.Parameters("Results").Direction = ParameterDirection.ReturnValue
                Dim rReader As SqlDataReader
                rReader = cmdRun.ExecuteReader
                While rReader.Read
                    ' VB's <> against Nothing is a string comparison, so this holds for any
                    ' non-empty text; a NULL LIM gives an empty SalesOrderLine. LIM 7 with
                    ' LineNumber 12 gives 007-12, and a LIM longer than three characters is not
                    ' cut.
                    If rReader("LIM").ToString <> Nothing Then
                        sLineNumber = rReader("LIM").ToString.PadLeft(3, "0") & "-" & rReader("LineNumber").ToString
                    Else
                        sLineNumber = ""
                    End If

                    ' Each column goes through ToString, so NULLs become empty elements and dates
                    ' and numbers take the machine's current culture format.
                    objw.WriteStartElement("R1")
                    objw.WriteElementString("PurchaseOrderNumber", rReader("PurchaseOrderNumber").ToString)
                    objw.WriteElementString("PurchaseOrderLine", rReader("PurchaseOrderLine").ToString)
                    objw.WriteElementString("SalesOrderNumber", rReader("SalesOrderNumber").ToString)
                    objw.WriteElementString("SalesOrderLine", sLineNumber)
                    objw.WriteElementString("WorkOrderNumber", rReader("WorkOrderNumber").ToString)
                    objw.WriteElementString("PartNumber", rReader("PartNumber").ToString)
                    objw.WriteElementString("PartDescription", rReader("PartDescription").ToString)
                    objw.WriteElementString("UnitOfMeasure", rReader("UnitOfMeasure").ToString)
                    objw.WriteElementString("PartSequenceNumber", rReader("PartSequenceNumber").ToString)
                    objw.WriteElementString("Color", rReader("Color").ToString)
                    objw.WriteElementString("ColorDescription", rReader("ColorDescription").ToString)
                    objw.WriteElementString("Profile", rReader("Profile").ToString)
                    objw.WriteElementString("Length", rReader("Length").ToString)
                    objw.WriteElementString("Angle1", rReader("Angle1").ToString)
                    objw.WriteElementString("Angle2", rReader("Angle2").ToString)
                    objw.WriteElementString("Cart", rReader("Cart").ToString)
                    objw.WriteElementString("Slot", rReader("Slot").ToString)
                    objw.WriteElementString("RequiredQuantity", rReader("RequiredQuantity").ToString)
                    objw.WriteElementString("Price", rReader("Price").ToString)
                    objw.WriteElementString("DueDate", rReader("DueDate").ToString)
                    objw.WriteElementString("ReworkReason", rReader("ReworkReason").ToString)
                    objw.WriteElementString("Rush", rReader("Rush").ToString)
                    objw.WriteElementString("ShipToName", rReader("ShipToName").ToString)
                    objw.WriteElementString("DeliverTo", rReader("DeliverTo").ToString)
                    objw.WriteEndElement()

                End While
                objw.WriteEndElement()
                objw.WriteEndDocument()

                ' Read while the reader is still open; the Using blocks then close the writer,
                ' which completes the file, and the connection before any upload.
                If rReader.HasRows = True Then bHasData = True

            End Using
            End Using

            ' Uploads only when the procedure returned rows, passing the archive name as written
            ' and the name the vendor receives.
            If bHasData = True Then FTPFile(cVendor, CommonFunctions.sArchiveFileName, CommonFunctions.sVendorFileName, True)
        End If
    End Sub

    ''' <summary>
    ''' Returns True whatever the PO holds; CreateFile's own row check decides whether anything is
    ''' sent.
    ''' </summary>
    Public Function DataExists() As Boolean Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.DataExists
        Return True
    End Function

    ''' <summary>
    ''' Built from sPONumber alone, so PO 45123 gives PO45123, and before Initialize just PO.
    ''' </summary>
    Public Function FileName() As String Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.FileName
        Return "PO" & sPONumber
    End Function

    Public Sub Initialize(dataAccess As BaseDataAccess, PONumber As String, sDirectory As String) Implements IPuchaseOrderIntegrationFile.Initialize
        pDataAccess = dataAccess
        sPONumber = PONumber
        sDir = sDirectory

        ' Dereferences pDataAccess.User, so a null data-access object or user throws here.
        CommonFunctions.GetUserSettings(pDataAccess.User.UserName)
    End Sub

End Class
