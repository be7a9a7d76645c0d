' Builds a detailed XML purchase-order file for the vendor with code cVendor and sends it by FTP,
' after updating promised dates for the order. Initialize stores the PO number that CreateFile,
' FileName and the date update read, so it must come first. CreateFile requires the BrateZo_CanUse
' permission and a Yes from a popup. It then streams each row of the stored procedure into an R1
' element under a Recordset root in the vendor's archive folder, and uploads the file only when
' rows came back.
Imports ZALDETIA.SchedulerNET
Imports System.IO
Imports System.Net.Mail
Imports System.Xml
Imports CommonLibrary.DataConnections
Public Class FrontLine
    Implements IPuchaseOrderIntegrationFile

    Private Const cErrorEmailFrom As String = "edi-app@company.example"
    Private Const cErrorEmailRecipient As String = "edi-support@company.example"
    Private Const cNBSP As String = "&#160;"
    Private Const cSMTPHost As String = "mailhost.example"
    Private Const cSMTPPort As String = "25"
    ''' <summary>
    ''' Vendor code selecting the archive folder and the FTP destination for this class.
    ''' </summary>
    Private Const cVendor As String = "12461"

    Private sDir As String
    Private sPONumber As String
    Private sPOLine As String = ""
    ''' <summary>
    ''' Reused across rows; every iteration assigns it before SalesOrderLine is written, so no value
    ''' carries over between rows.
    ''' </summary>
    Private sLineNumber As String = ""
    Private pDataAccess As BaseDataAccess

    Public Sub CreateFile(FileName As String) Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.CreateFile
        ' Runs before the permission check and the prompt, so dates change even when the method
        ' returns without a file.
        ChangePromisedDates(sPONumber)

        ' Proceeds only when BrateZo_CanUse exists and parses as true. A missing key, "false" or
        ' unparsable text returns before the popup is shown.
        If (CommonFunctions.securitySettings.ContainsKey("BrateZo_CanUse")) Then
            Dim canUse As Boolean
            Boolean.TryParse(CommonFunctions.securitySettings("BrateZo_CanUse").ToLower, canUse)

            If (canUse = False) Then
                Return
            End If
        Else
            Return
        End If
        ' The popup is created only after the permission check passes, so a user without
        ' permission never sees it.
        Dim frmPop As frmPopUp = New frmPopUp()
        Dim result = frmPop.ShowDialog()
        frmPop.Dispose()

        If result = vbCancel Then
            Return
        End If

        ' Only Yes builds the file. Cancel has already returned, and any other result skips this
        ' block.
        If result = vbYes Then
            ' Must run before the XML path is built, since sArchiveFileName and sVendorFileName
            ' are used by XmlWriter.Create and FTPFile.
            GetFileNames(FileName, ".xml")
            Dim hasData As Boolean = False
            Dim cn As New SqlClient.SqlConnection(getMilenixConnectionString)
            Dim cmd As New SqlClient.SqlCommand
            Dim dr As SqlClient.SqlDataReader
            Dim xmlSettings As XmlWriterSettings = New XmlWriterSettings()
            xmlSettings.Indent = True

            Try
            ' Creating the writer creates the archive file at once. An empty result still leaves a
            ' file holding only an empty Recordset root, which is not uploaded.
            Using writer As XmlWriter = XmlWriter.Create(Path.Combine(GetArchiveFilePath(cVendor), sArchiveFileName), xmlSettings)

                writer.WriteStartDocument()
                writer.WriteStartElement("Recordset")
                cn.Open()
                cmd.CommandText = "[FENMERO].[POEDI_Get-EDIData]"
                cmd.CommandType = CommandType.StoredProcedure
                ' The procedure gets 300 seconds to return its rows.
                cmd.CommandTimeout = 300
                cmd.Connection = cn
                cmd.Parameters.AddWithValue("@PONumber", sPONumber)
                cmd.Parameters.AddWithValue("Results", "")
                cmd.Parameters("Results").Direction = ParameterDirection.ReturnValue
                ' The reader must return every column named below, because the indexer throws on
                ' an unknown name and the file is abandoned mid-write.
                dr = cmd.ExecuteReader()

                While (dr.Read())
                    ' A non-empty LIM is padded to three digits and joined to LineNumber: LIM "12"
                    ' with LineNumber "3" gives "012-3", and LIM "1234" stays "1234-3". A NULL LIM
                    ' reads as "" and gives an empty SalesOrderLine.
                    If dr("LIM").ToString <> Nothing Then
                        sLineNumber = dr("LIM").ToString.PadLeft(3, "0") + "-" + dr("LineNumber").ToString
                    Else
                        sLineNumber = ""
                    End If

                    ' Element order inside R1 follows the order of these calls, so moving a line
                    ' moves its element in the output.
                    writer.WriteStartElement("R1") 'Required element set for XML import template
                    writer.WriteElementString("PurchaseOrderNumber", dr("PurchaseOrderNumber").ToString)
                    writer.WriteElementString("PurchaseOrderLine", dr("PurchaseOrderLine").ToString)
                    ' GetDateTime needs a non-NULL datetime value; a NULL DueDate throws and stops
                    ' the file. The yyyy-MM-dd format keeps only the date part, with a four-digit
                    ' year and two-digit month and day.
                    Dim dueDate As Date = dr.GetDateTime(dr.GetOrdinal("DueDate"))
                    writer.WriteElementString("DueDate", dueDate.ToString("yyyy-MM-dd"))
                    writer.WriteElementString("Price", dr("Price").ToString)
                    writer.WriteElementString("PartNumber", dr("PartNumber").ToString)
                    writer.WriteElementString("SalesOrderNumber", dr("SalesOrderNumber").ToString)
                    writer.WriteElementString("SalesOrderLine", sLineNumber)
                    writer.WriteElementString("Customer", dr("Customer").ToString)
                    writer.WriteElementString("OrderName", dr("OrderName").ToString)
                    writer.WriteElementString("CustomerPO", dr("CustomerPO").ToString)
                    ' Same rule as DueDate: ShipDate must be non-NULL, and only its date part is
                    ' written.
                    Dim shipDate = dr.GetDateTime(dr.GetOrdinal("ShipDate"))
                    writer.WriteElementString("ShipDate", shipDate.ToString("yyyy-MM-dd"))
                    writer.WriteElementString("RequiredQuantity", dr("RequiredQuantity").ToString)
                    ' These source column names contain spaces, which XML element names cannot, so
                    ' each value goes under a space-free name without the EDI prefix. Values are
                    ' copied as text without conversion.
                    writer.WriteElementString("GrilleWidth", dr("EDI Grille Width").ToString)
                    writer.WriteElementString("GrilleHeight", dr("EDI Grille Height").ToString)
                    writer.WriteElementString("GrilleOSMWidth", dr("EDI Grille OSM Width").ToString)
                    writer.WriteElementString("GrilleOSMHeight", dr("EDI Grille OSM Height").ToString)
                    writer.WriteElementString("GrilleType", dr("EDI Grille Type").ToString)
                    writer.WriteElementString("GrillePattern", dr("EDI Grille Pattern").ToString)
                    writer.WriteElementString("GrilleSymmetryWidth", dr("EDI Grille Symmetry Width").ToString)
                    writer.WriteElementString("GrilleSymmetryHeight", dr("EDI Grille Symmetry Height").ToString)
                    writer.WriteElementString("BarProfile", dr("EDI Bar Profile").ToString)
                    writer.WriteElementString("SurroundProfile", dr("EDI Surround Profile").ToString)
                    writer.WriteElementString("Fastener", dr("EDI Fastener").ToString)
                    writer.WriteElementString("FastenerQuantity", dr("EDI Fastener Quantity").ToString)
                    writer.WriteElementString("FastenerPartNumber", dr("EDI Fastener Part Number").ToString)
                    writer.WriteElementString("Finish", dr("EDI Finish").ToString)
                    writer.WriteElementString("Species", dr("EDI Species").ToString)
                    writer.WriteElementString("LitesWide", dr("EDI Lites Wide").ToString)
                    writer.WriteElementString("LitesHigh", dr("EDI Lites High").ToString)
                    ' Container, barcode, text and assembly columns are copied unchanged by name;
                    ' a NULL value becomes an element with no text.
                    writer.WriteElementString("ContainerLabel", dr("ContainerLabel").ToString)
                    writer.WriteElementString("ContainerOrder", dr("ContainerOrder").ToString)
                    writer.WriteElementString("BarcodeText", dr("BarcodeText").ToString)
                    writer.WriteElementString("Text1", dr("Text1").ToString)
                    writer.WriteElementString("Text2", dr("Text2").ToString)
                    writer.WriteElementString("AssemblyLabel", dr("AssemblyLabel").ToString)
                    writer.WriteElementString("AssemblyDescription", dr("AssemblyDescription").ToString)
                    writer.WriteElementString("TrackingNumber", dr("TrackingNumber").ToString)
                    writer.WriteElementString("ComponentType", dr("EDI Component Type").ToString)
                    writer.WriteElementString("ShippingZoneName", dr("ShippingZoneName").ToString)
                    ' Twenty horizontal bar dimensions follow, numbered 1 to 20 in both column and
                    ' element names. Each one is written even when its column is NULL, so every R1
                    ' carries all twenty.
                    writer.WriteElementString("HorizontalBarDim1", dr("EDI Horizontal Bar Dim 1").ToString)
                    writer.WriteElementString("HorizontalBarDim2", dr("EDI Horizontal Bar Dim 2").ToString)
                    writer.WriteElementString("HorizontalBarDim3", dr("EDI Horizontal Bar Dim 3").ToString)
                    writer.WriteElementString("HorizontalBarDim4", dr("EDI Horizontal Bar Dim 4").ToString)
                    writer.WriteElementString("HorizontalBarDim5", dr("EDI Horizontal Bar Dim 5").ToString)
                    writer.WriteElementString("HorizontalBarDim6", dr("EDI Horizontal Bar Dim 6").ToString)
                    writer.WriteElementString("HorizontalBarDim7", dr("EDI Horizontal Bar Dim 7").ToString)
                    writer.WriteElementString("HorizontalBarDim8", dr("EDI Horizontal Bar Dim 8").ToString)
                    writer.WriteElementString("HorizontalBarDim9", dr("EDI Horizontal Bar Dim 9").ToString)
                    writer.WriteElementString("HorizontalBarDim10", dr("EDI Horizontal Bar Dim 10").ToString)
                    writer.WriteElementString("HorizontalBarDim11", dr("EDI Horizontal Bar Dim 11").ToString)
                    writer.WriteElementString("HorizontalBarDim12", dr("EDI Horizontal Bar Dim 12").ToString)
                    writer.WriteElementString("HorizontalBarDim13", dr("EDI Horizontal Bar Dim 13").ToString)
                    writer.WriteElementString("HorizontalBarDim14", dr("EDI Horizontal Bar Dim 14").ToString)
                    writer.WriteElementString("HorizontalBarDim15", dr("EDI Horizontal Bar Dim 15").ToString)
                    writer.WriteElementString("HorizontalBarDim16", dr("EDI Horizontal Bar Dim 16").ToString)
                    writer.WriteElementString("HorizontalBarDim17", dr("EDI Horizontal Bar Dim 17").ToString)
                    writer.WriteElementString("HorizontalBarDim18", dr("EDI Horizontal Bar Dim 18").ToString)
                    writer.WriteElementString("HorizontalBarDim19", dr("EDI Horizontal Bar Dim 19").ToString)
                    writer.WriteElementString("HorizontalBarDim20", dr("EDI Horizontal Bar Dim 20").ToString)
                    ' The twenty vertical bar dimensions use the same one-to-one numbering as the
                    ' horizontal ones.
                    writer.WriteElementString("VerticalBarDim1", dr("EDI Vertical Bar Dim 1").ToString)
                    writer.WriteElementString("VerticalBarDim2", dr("EDI Vertical Bar Dim 2").ToString)
                    writer.WriteElementString("VerticalBarDim3", dr("EDI Vertical Bar Dim 3").ToString)
                    writer.WriteElementString("VerticalBarDim4", dr("EDI Vertical Bar Dim 4").ToString)
                    writer.WriteElementString("VerticalBarDim5", dr("EDI Vertical Bar Dim 5").ToString)
                    writer.WriteElementString("VerticalBarDim6", dr("EDI Vertical Bar Dim 6").ToString)
                    writer.WriteElementString("VerticalBarDim7", dr("EDI Vertical Bar Dim 7").ToString)
                    writer.WriteElementString("VerticalBarDim8", dr("EDI Vertical Bar Dim 8").ToString)
                    writer.WriteElementString("VerticalBarDim9", dr("EDI Vertical Bar Dim 9").ToString)
                    writer.WriteElementString("VerticalBarDim10", dr("EDI Vertical Bar Dim 10").ToString)
                    writer.WriteElementString("VerticalBarDim11", dr("EDI Vertical Bar Dim 11").ToString)
                    writer.WriteElementString("VerticalBarDim12", dr("EDI Vertical Bar Dim 12").ToString)
                    writer.WriteElementString("VerticalBarDim13", dr("EDI Vertical Bar Dim 13").ToString)
                    writer.WriteElementString("VerticalBarDim14", dr("EDI Vertical Bar Dim 14").ToString)
                    writer.WriteElementString("VerticalBarDim15", dr("EDI Vertical Bar Dim 15").ToString)
                    writer.WriteElementString("VerticalBarDim16", dr("EDI Vertical Bar Dim 16").ToString)
                    writer.WriteElementString("VerticalBarDim17", dr("EDI Vertical Bar Dim 17").ToString)
                    writer.WriteElementString("VerticalBarDim18", dr("EDI Vertical Bar Dim 18").ToString)
                    writer.WriteElementString("VerticalBarDim19", dr("EDI Vertical Bar Dim 19").ToString)
                    writer.WriteElementString("VerticalBarDim20", dr("EDI Vertical Bar Dim 20").ToString)

                    ' Closes R1 before the next row; without it the next row's element would nest
                    ' inside this one.
                    writer.WriteEndElement() 'End R1 element
                End While

                writer.WriteEndElement() 'Close recordset
                writer.WriteEndDocument()

                ' HasRows still reports after the loop whether any row was returned, so hasData is
                ' True only when at least one R1 was written.
                If dr.HasRows Then
                    hasData = True
                End If
            End Using
            Finally
                ' Runs even when the query or a date read throws; the exception still reaches the
                ' caller and no upload happens.
                cn.Close()
            End Try
            ' The upload runs after the Using block has flushed and closed the file, and only when
            ' rows were found. The final argument is True here, while the Engineered Profiles file
            ' passes False.
            If hasData Then
                'FTP's To Frontline
                FTPFile(cVendor, sArchiveFileName, sVendorFileName, True)
            End If
        End If
    End Sub

    Public Function DataExists() As Boolean Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.DataExists
        ' Always True; whether a file is sent is decided inside CreateFile from the query result.
        Return True

    End Function

    Public Function FileName() As String Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.FileName
        ' PO number "4512" yields "PO4512". Before Initialize the number is Nothing and the result
        ' is "PO".
        Return "PO" + sPONumber
    End Function

    Public Sub Initialize(ByVal dataAccess As ZALDETIA.SchedulerNET.BaseDataAccess, ByVal PONumber As String, ByVal sDirectory As String) Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.Initialize
        pDataAccess = dataAccess
        sPONumber = PONumber
        sDir = sDirectory
        ' Loads settings for the current user's name; dataAccess and its User must be non-null for
        ' this line to run.
        GetUserSettings(pDataAccess.User.UserName)
    End Sub

    Public Sub New()
        ' loadConfig runs when the object is built, before Initialize supplies the PO number.
        loadConfig()
    End Sub

End Class
