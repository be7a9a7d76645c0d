' Exports one purchase order for the vendor code in cVendor as an X12-style EDI text file, with *
' between elements, ~ after each segment and one segment per line. CreateFile checks
' BrateZo_CanUse, sets .edi file names and runs GetPartInstructionsForScreenco for the PO. From
' the first row it writes the interchange, group and transaction headers and the ship-to and
' bill-to blocks; from every row it writes PO1, CTP and PID; then come totals and trailers.
' Counters summed across rows feed CTT, AMT and SE, and FTPFile sends the file only when rows came
' back.
Imports ZALDETIA.SchedulerNET
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.IO
Imports CommonFunctions
Imports User
Imports Scheduler.Interface.ScreencoInterface
Imports System.Windows.Forms.DialogResult
Imports System.ServiceModel

Public Class Screenco
    Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile

    Const cErrorEmailFrom As String = "wtsapp@company.example"
    Const cErrorEmailRecipient As String = "edi.support@company.example"
    Const cNBSP As String = "&#160;"
    Const cSMTPHost As String = "mail.company.example"
    Const cSMTPPort As String = "25"
    ''' <summary>
    ''' Chooses the archive folder and the FTP target for every file this class writes.
    ''' </summary>
    Const cVendor As String = "10430"

    Dim sDir As String
    ''' <summary>
    ''' Nothing until Initialize sets it; the stored procedure and FileName both read it.
    ''' </summary>
    Dim sPONumber As String
    Dim sPOLine As String = ""
    Dim pDataAccess As BaseDataAccess

    Public Sub New()
        loadConfig()
    End Sub

    ''' <summary>
    ''' Unlike the XML export there is no dialog and no quantity or date adjustment; the permission
    ''' setting is the only gate.
    ''' </summary>
    Public Sub CreateFile(ByVal FileName As String) Implements IPuchaseOrderIntegrationFile.CreateFile
        ' sp separates elements; the segment terminator ~ is written as a literal after each
        ' segment.
        Dim sp As String = "*"

        ' A missing BrateZo_CanUse entry, or a value that does not parse as a Boolean, leaves
        ' bCanUse False and ends the call silently, with no file and no upload.
        If securitySettings.ContainsKey("BrateZo_CanUse") Then
            Dim bCanUse As Boolean
            Boolean.TryParse(securitySettings("BrateZo_CanUse").ToLower, bCanUse)

            If Not bCanUse Then
                Exit Sub
            End If
        Else
            Exit Sub
        End If

        ' Sets the .edi names before the writer opens; the archive path and the FTPFile call read
        ' them from CommonFunctions afterwards.
        GetFileNames(FileName, ".edi")

        Dim bHasData As Boolean = False
        ' Makes the header and address segments come only from the first row; those columns on
        ' later rows are never read.
        Dim bFirstLine As Boolean = True
        Using conn As New SqlConnection(getMilenixConnectionString)
        Dim cmdRun As New SqlCommand

        ' These counters start at zero by VB default: iLineCTT counts rows, dHashCTT sums PO102,
        ' dPriceCTT sums PO104 and iSegCount becomes SE01.
        Dim dPriceCTT As Double
        Dim dHashCTT As Double
        Dim iLineCTT As Integer
        Dim iSegCount As Integer

        ' The file is created, or overwritten, before the query runs, so an empty result still
        ' leaves a file in the archive folder.
        Using objw As New StreamWriter(IO.Path.Combine(CommonFunctions.GetArchiveFilePath(cVendor), CommonFunctions.sArchiveFileName))

            conn.Open()
            ' Create the data set for all Detail Lines
            cmdRun.CommandText = "GetPartInstructionsForScreenco"
            cmdRun.CommandType = CommandType.StoredProcedure
            cmdRun.CommandTimeout = 300
            cmdRun.Connection = conn
            cmdRun.Parameters.AddWithValue("@PONumber", sPONumber)
            cmdRun.Parameters.AddWithValue("Results", "")
            cmdRun.Parameters("Results").Direction = ParameterDirection.ReturnValue
            Dim rReader As SqlDataReader
            rReader = cmdRun.ExecuteReader

            While rReader.Read
                ' Row one opens the interchange, group and transaction set before its own line
                ' segments are written below.
                If bFirstLine Then
                    ' ISA and GS lie outside the transaction set, so neither is counted.
                    objw.Write("ISA")
                    objw.Write(sp)
                    objw.Write(rReader("ISA01").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("ISA02").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("ISA03").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("ISA04").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("ISA05").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("ISA06").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("ISA07").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("ISA08").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("ISA09").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("ISA10").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("ISA11").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("ISA12").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("ISA13").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("ISA14").ToString)
                    objw.Write(sp)
                    ' ISA15 comes from configuration: T when GlobalSettings.UsedForTesting reads
                    ' TRUE in any letter case, P for any other value.
                    If configValues.Item("GlobalSettings.UsedForTesting").ToUpper = "TRUE" Then
                        objw.Write("T")
                    Else
                        objw.Write("P")
                    End If
                    ' Every segment ends with ~ followed by a WriteLine, which gives one segment
                    ' per line; the last segment, IEA, gets no trailing line break.
                    objw.Write("~")
                    objw.WriteLine()

                    objw.Write("GS")
                    objw.Write(sp)
                    objw.Write(rReader("GS01").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("GS02").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("GS03").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("GS04").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("GS05").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("GS06").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("GS07").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("GS08").ToString)
                    objw.Write("~")
                    iSegCount += 1
                    objw.WriteLine()

                    objw.Write("ST")
                    objw.Write(sp)
                    objw.Write(rReader("ST01").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("ST02").ToString)
                    objw.Write("~")
                    iSegCount += 1
                    objw.WriteLine()

                    objw.Write("BEG")
                    objw.Write(sp)
                    objw.Write(rReader("BEG01").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("BEG02").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("BEG03").ToString)
                    ' The doubled separator leaves BEG04 empty so BEG05 keeps its fifth position.
                    objw.Write(sp)
                    objw.Write(sp)
                    objw.Write(rReader("BEG05").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("BEG06").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("BEG07").ToString)
                    objw.Write("~")
                    iSegCount += 1

                    'N1 ~ N4;ST
                    objw.WriteLine()
                    ' Ship-to party from the _ST columns; the same N1, N3 and N4 trio follows for
                    ' bill-to from the _BT columns.
                    objw.Write("N1")
                    objw.Write(sp)
                    objw.Write(rReader("N101_ST").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("N102_ST").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("N103_ST").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("N104_ST").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("N106_ST").ToString)
                    objw.Write("~")
                    iSegCount += 1
                    'Ship to: Address 1,   Ship To: City
                    objw.WriteLine()
                    objw.Write("N3")
                    objw.Write(sp)
                    objw.Write(rReader("N301_ST").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("N302_ST").ToString)
                    objw.Write("~")
                    iSegCount += 1
                    'Ship to: State, Ship To: Zip, Ship To Country
                    objw.WriteLine()
                    objw.Write("N4")
                    objw.Write(sp)
                    objw.Write(rReader("N401_ST").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("N402_ST").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("N403_ST").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("N404_ST").ToString)
                    objw.Write("~")
                    iSegCount += 1
                    'ST

                    'N1 ~N4:BT
                    objw.WriteLine()
                    objw.Write("N1")
                    objw.Write(sp)
                    objw.Write(rReader("N101_BT").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("N102_BT").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("N103_BT").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("N104_BT").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("N106_BT").ToString)
                    objw.Write("~")
                    iSegCount += 1
                    'Bill To: Address 1,   Bill To: City
                    objw.WriteLine()
                    objw.Write("N3")
                    objw.Write(sp)
                    objw.Write(rReader("N301_BT").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("N302_BT").ToString)
                    objw.Write("~")
                    'Bill To: State, Bill To: Zip, Bill To Country
                    iSegCount += 1
                    objw.WriteLine()
                    objw.Write("N4")
                    objw.Write(sp)
                    objw.Write(rReader("N401_BT").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("N402_BT").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("N403_BT").ToString)
                    objw.Write(sp)
                    objw.Write(rReader("N404_BT").ToString)
                    objw.Write("~")
                End If
                ' Sits outside the first-row block, so it runs on every row as one of the three
                ' per-row increments in the SE count.
                iSegCount += 1
                'BT
                objw.WriteLine()

                ' Written for every row; the doubled separator after PO104 leaves PO105 empty.
                objw.Write("PO1")
                objw.Write(sp)
                objw.Write(rReader("PO101").ToString)
                objw.Write(sp)
                objw.Write(rReader("PO102").ToString)
                objw.Write(sp)
                objw.Write(rReader("PO103").ToString)
                objw.Write(sp)
                objw.Write(rReader("PO104").ToString)
                objw.Write(sp)
                objw.Write(sp)
                objw.Write(rReader("PO106").ToString)
                objw.Write(sp)
                objw.Write(rReader("PO107").ToString)
                objw.Write(sp)
                objw.Write(rReader("PO108").ToString)
                objw.Write(sp)
                objw.Write(rReader("PO109").ToString)
                objw.Write(sp)
                objw.Write(rReader("PO110").ToString)
                objw.Write(sp)
                objw.Write(rReader("PO111").ToString)
                objw.Write(sp)
                objw.Write(rReader("PO112").ToString)
                objw.Write(sp)
                objw.Write(rReader("PO113").ToString)
                objw.Write(sp)
                objw.Write(rReader("PO114").ToString)
                objw.Write(sp)
                objw.Write(rReader("PO115").ToString)
                objw.Write(sp)
                objw.Write(rReader("PO116").ToString)
                objw.Write(sp)
                objw.Write(rReader("PO117").ToString)
                objw.Write(sp)
                objw.Write(rReader("PO118").ToString)
                objw.Write(sp)
                objw.Write(rReader("PO119").ToString)
                objw.Write(sp)
                objw.Write(rReader("PO120").ToString)
                objw.Write(sp)
                objw.Write(rReader("PO121").ToString)
                objw.Write("~")
                iSegCount += 1
                objw.WriteLine()

                ' CTP01 is left empty, so the doubled separator puts CTP02 in its own position.
                objw.Write("CTP")
                objw.Write(sp)
                objw.Write(sp)
                objw.Write(rReader("CTP02").ToString)
                objw.Write(sp)
                objw.Write(rReader("CTP03").ToString)
                objw.Write("~")
                iSegCount += 1
                objw.WriteLine()

                ' Three extra separators leave PID02 to PID04 empty before PID05.
                objw.Write("PID")
                objw.Write(sp)
                objw.Write(rReader("PID01").ToString)
                objw.Write(sp)
                objw.Write(sp)
                objw.Write(sp)
                objw.Write(sp)
                objw.Write(rReader("PID05").ToString)
                objw.Write("~")
                ' CType converts PO102 and PO104 as the row holds them, and a NULL in either
                ' throws, ending CreateFile with the Using blocks closing the file and connection
                ' and nothing uploaded. Rows with PO102 of 2 and 3.5 give CTT02 of 5.5, and PO104
                ' is added once per row, not multiplied by the quantity.
                iLineCTT += 1
                dHashCTT += CType(rReader("PO102"), Double)
                dPriceCTT += CType(rReader("PO104"), Double)
                ' Cleared only after the row is fully written, so every header segment comes from
                ' row one.
                bFirstLine = False

            End While
            ' iSegCount gains one per header segment from ST on the first row, three per row, two
            ' here and one for SE. With n rows, SE01 is 11 + 3n, which is 14 for one row; with no rows it is 3.
            iSegCount += 1
            objw.WriteLine()
            ' With no rows none of ISA through the addresses is written, yet CTT with a count of
            ' 0, AMT, SE, GE and IEA still go into the archive file, which is then not uploaded.
            objw.Write("CTT")
            objw.Write(sp)
            ' CTT01 is the number of rows read, one PO1 per row.
            objw.Write(iLineCTT.ToString)
            objw.Write(sp)
            ' The invariant culture keeps the decimal separator a period whatever the machine settings.
            objw.Write(dHashCTT.ToString(System.Globalization.CultureInfo.InvariantCulture))
            objw.Write("~")

            iSegCount += 1
            objw.WriteLine()
            ' AMT with qualifier ZZ carries the sum of the PO104 values, formatted with the same
            ' invariant culture as the hash total.
            objw.Write("AMT")
            objw.Write(sp)
            objw.Write("ZZ")
            objw.Write(sp)
            objw.Write(dPriceCTT.ToString(System.Globalization.CultureInfo.InvariantCulture))
            objw.Write("~")

            iSegCount += 1
            objw.WriteLine()
            objw.Write("SE")
            objw.Write(sp)
            objw.Write(iSegCount.ToString)
            objw.Write(sp)
            ' SE02 here, GE02 and IEA02 below are fixed literals, identical in every file this
            ' class writes.
            objw.Write("000000010")
            objw.Write("~")

            objw.WriteLine()
            ' GE01 and IEA01 are 1 because a file with rows holds a single transaction set inside
            ' a single group.
            objw.Write("GE")
            objw.Write(sp)
            objw.Write("1")
            objw.Write(sp)
            objw.Write("1421")
            objw.Write("~")

            objw.WriteLine()
            objw.Write("IEA")
            objw.Write(sp)
            objw.Write("1")
            objw.Write(sp)
            objw.Write("000003438")
            objw.Write("~")


            ' Read while the reader is still open; the Using blocks then close the writer, which
            ' completes the file, and the connection before the upload.
            If rReader.HasRows = True Then bHasData = True

        End Using
        conn.Close()
        End Using

        ' Uploads only when rows were returned; this export passes False as the last argument
        ' where the XML export passes True.
        If bHasData = True Then FTPFile(cVendor, CommonFunctions.sArchiveFileName, CommonFunctions.sVendorFileName, False)
    End Sub

    ''' <summary>
    ''' Returns True for any PO; the row check in CreateFile alone decides whether a file is sent.
    ''' </summary>
    Public Function DataExists() As Boolean Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.DataExists
        Return True
    End Function

    ''' <summary>
    ''' PO 45123 gives PO45123, and a call before Initialize gives just PO.
    ''' </summary>
    Public Function FileName() As String Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.FileName
        Return "PO" & sPONumber
    End Function

    Public Sub Initialize(dataAccess As BaseDataAccess, PONumber As String, sDirectory As String) Implements IPuchaseOrderIntegrationFile.Initialize
        pDataAccess = dataAccess
        sPONumber = PONumber
        sDir = sDirectory

        ' Dereferences pDataAccess.User, so a null data-access object or user throws before the
        ' settings load.
        CommonFunctions.GetUserSettings(pDataAccess.User.UserName)
    End Sub

End Class
