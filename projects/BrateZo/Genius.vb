' Builds an X12 purchase-order file for one PO number and hands it to FTPFile for vendor cVendor.
' Initialize stores the PO number that FileName, ChangePromisedDates and the stored procedure all
' read, so it has to run before CreateFile. CreateFile checks the BrateZo_CanUse setting and asks
' for a Yes in frmPopUp. It then streams the rows of [FENMERO].[POEDI_Get-EDIData] into an archive
' file: the first row supplies the interchange, group and order header segments, each row adds one
' PO1 with 17 PID segments, and running totals feed the trailer. The upload happens only after the
' writer is closed, and only when the query returned rows.
Imports System.Data.SqlClient

Public Class Genius
    Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile

    Private Const cErrorEmailFrom As String = "app@company.example"
    Private Const cErrorEmailRecipient As String = "support@company.example"
    Private Const cNBSP As String = "&#160;"
    Private Const cSMTPHost As String = "mailhost.example"
    Private Const cSMTPPort As String = "25"
    ''' <summary>
    ''' Vendor key used twice: GetArchiveFilePath turns it into the directory part of the archive
    ''' path, and FTPFile receives it for the upload.
    ''' </summary>
    Private Const cVendor As String = "98231"

#Region " Private Members "

    Private sDir As String
    ''' <summary>
    ''' Set only by Initialize and Nothing until then; CreateFile, FileName and the stored procedure
    ''' parameter all read it.
    ''' </summary>
    Private sPONumber As String
    Private sPOLine As String = ""
    Private pDataAccess As ZALDETIA.SchedulerNET.BaseDataAccess

#End Region

#Region " Constructors "

    ''' <summary>
    ''' loadConfig runs here, before any other member, so CreateFile can later read configValues for
    ''' the test or production flag.
    ''' </summary>
    Public Sub New()
        Call loadConfig()
    End Sub

#End Region

    ''' <summary>
    ''' Writes nothing unless the user's BrateZo_CanUse setting parses as True and the user then
    ''' answers Yes in the dialog.
    ''' </summary>
    Public Sub CreateFile(ByVal FileName As String) Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.CreateFile
        Dim form As New frmPopUp
        Dim feedback As DialogResult
        ' Written after the last element of every segment, so it ends each segment; the "~" below
        ' is written between elements.
        Dim sPromisedDate = "\"
        Dim sReference = "~"
        ' Runs before the permission check and the dialog, so it happens even when the method then
        ' exits without writing a file.
        Call ChangePromisedDates(sPONumber)
        Dim can_use As Boolean
        ' A missing key exits. A value that does not parse as a Boolean leaves can_use at False
        ' and also exits. For example, "TRUE" is lowercased to "true", parses as True and goes on
        ' to the dialog.
        If securitySettings.ContainsKey("BrateZo_CanUse") Then
            Boolean.TryParse(securitySettings("BrateZo_CanUse").ToLower, can_use)
            If can_use = False Then
                Exit Sub
            End If
        Else
            Exit Sub

        End If
        feedback = form.ShowDialog
        ' Only the dialog result is used afterwards, so the form is disposed at once.
        form.Dispose()
        If feedback = DialogResult.Cancel Then Exit Sub
        ' Only Yes writes a file. Any result other than Cancel or Yes, such as No, falls past this
        ' block and ends the method without output.
        If feedback = DialogResult.Yes Then
            ' Called with the caller's FileName and ".edi". The sArchiveFileName and
            ' sVendorFileName read below are used only after this call.
            Call GetFileNames(FileName, ".edi")
            Dim bHasdata As Boolean = False
            Dim bisHeader As Boolean = True
            Dim cn = New SqlConnection(getMilenixConnectionString())
            Dim Cmd = New SqlCommand
            Dim nTotalPrice As Double = 0
            Dim nPreviousTotalPrice As Double = 0
            Dim nPOLines As Integer = 0
            Dim nIteration As Integer = 0

            ' The writer creates the archive file before the connection opens or the query runs. A
            ' file is therefore left on disk even when the procedure returns no rows.
            Using cnScope As SqlConnection = cn, sw As New System.IO.StreamWriter(System.IO.Path.Combine(GetArchiveFilePath(cVendor), sArchiveFileName))

                cn.Open()
                Cmd.CommandText = "[FENMERO].[POEDI_Get-EDIData]"
                Cmd.CommandType = CommandType.StoredProcedure
                ' Timeout is 300 seconds for the procedure call.
                Cmd.CommandTimeout = 300
                Cmd.Connection = cn
                Cmd.Parameters.AddWithValue("@PONumber", sPONumber)
                Cmd.Parameters.AddWithValue("Results", "")
                Cmd.Parameters("Results").Direction = ParameterDirection.ReturnValue
                Dim rdr = Cmd.ExecuteReader

                ' Header columns are read from the first row only, so header values on later rows
                ' are ignored. Every row must still carry the PO1 and PID columns.
                While rdr.Read
                    ' nIteration is raised before every segment from ST to SE and becomes the SE
                    ' count. ISA, GS, GE and IEA are not counted. With two rows: 8 header + 2 × 18
                    ' line segments + CTT + AMT + SE = 47.
                    If bisHeader Then

                        sw.Write("ISA")
                        sw.Write(sReference)
                        sw.Write(rdr("ISA01").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("ISA02").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("ISA03").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("ISA04").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("ISA05").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("ISA06").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("ISA07").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("ISA08").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("ISA09").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("ISA10").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("ISA11").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("ISA12").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("ISA13").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("ISA14").ToString)
                        sw.Write(sReference)
                        ' ISA15 usage indicator: "T" when the setting equals TRUE in any letter
                        ' case, otherwise "P".
                        If configValues("GlobalSettings.UsedForTesting").ToUpper = "TRUE" Then
                            sw.Write("T")
                        Else
                            sw.Write("P")
                        End If
                        sw.Write(sPromisedDate)

                        sw.WriteLine()
                        sw.Write("GS")
                        sw.Write(sReference)
                        sw.Write(rdr("GS01").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("GS02").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("GS03").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("GS04").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("GS05").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("GS06").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("GS07").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("GS08").ToString)
                        sw.Write(sPromisedDate)
                        nIteration += 1

                        sw.WriteLine()
                        sw.Write("ST")
                        sw.Write(sReference)
                        sw.Write(rdr("ST01").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("ST02").ToString)
                        sw.Write(sPromisedDate)
                        nIteration += 1

                        sw.WriteLine()
                        sw.Write("BEG")
                        sw.Write(sReference)
                        sw.Write(rdr("BEG01").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("BEG02").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("BEG03").ToString)
                        sw.Write(sReference)
                        ' Two separators in a row leave BEG04 empty between BEG03 and BEG05.
                        sw.Write(sReference)
                        sw.Write(rdr("BEG05").ToString)
                        sw.Write(sReference)

                        sw.Write(rdr("BEG06").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("BEG07").ToString)
                        sw.Write(sPromisedDate)
                        nIteration += 1

                        sw.WriteLine()
                        sw.Write("N1")
                        sw.Write(sReference)
                        ' Ship-to block, read from the _ST columns; the bill-to block further down
                        ' uses the _BT columns. N105 is not written: N104 is followed directly by
                        ' N106.
                        sw.Write(rdr("N101_ST").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("N102_ST").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("N103_ST").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("N104_ST").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("N106_ST").ToString)
                        sw.Write(sPromisedDate)
                        nIteration += 1

                        sw.WriteLine()
                        sw.Write("N3")
                        sw.Write(sReference)
                        sw.Write(rdr("N301_ST").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("N302_ST").ToString)
                        sw.Write(sPromisedDate)
                        nIteration += 1

                        sw.WriteLine()
                        sw.Write("N4")
                        sw.Write(sReference)
                        sw.Write(rdr("N401_ST").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("N402_ST").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("N403_ST").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("N404_ST").ToString)
                        sw.Write(sPromisedDate)
                        nIteration += 1

                        sw.WriteLine()
                        sw.Write("N1")
                        sw.Write(sReference)
                        sw.Write(rdr("N101_BT").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("N102_BT").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("N103_BT").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("N104_BT").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("N106_BT").ToString)
                        sw.Write(sPromisedDate)
                        nIteration += 1

                        sw.WriteLine()
                        sw.Write("N3")
                        sw.Write(sReference)
                        sw.Write(rdr("N301_BT").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("N302_BT").ToString)
                        sw.Write(sPromisedDate)
                        nIteration += 1

                        sw.WriteLine()
                        sw.Write("N4")
                        sw.Write(sReference)
                        sw.Write(rdr("N401_BT").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("N402_BT").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("N403_BT").ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("N404_BT").ToString)
                        sw.Write(sPromisedDate)

                    End If
                    ' PO1 is written for every row, including the first, right after the header
                    ' segments.
                    nIteration += 1

                    sw.WriteLine()
                    sw.Write("PO1")
                    sw.Write(sReference)
                    sw.Write(rdr("PO101").ToString)
                    sw.Write(sReference)
                    sw.Write(rdr("PO102").ToString)
                    sw.Write(sReference)
                    sw.Write(rdr("PO103").ToString)
                    sw.Write(sReference)
                    sw.Write(rdr("PO104").ToString)
                    sw.Write(sReference)
                    ' Two separators in a row leave PO105 empty.
                    sw.Write(sReference)
                    sw.Write(rdr("PO106").ToString)
                    sw.Write(sReference)
                    sw.Write(rdr("PO107").ToString)
                    sw.Write(sPromisedDate)

                    ' Exactly 17 PID segments per row, from columns PID01_1 through PID05_17. A
                    ' missing column makes the reader throw IndexOutOfRangeException. Empty values
                    ' still produce a segment such as PID~~~~~\.
                    For i = 1 To 17
                        nIteration += 1

                        sw.WriteLine()
                        sw.Write("PID")
                        sw.Write(sReference)
                        sw.Write(rdr("PID01_" + i.ToString).ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("PID02_" + i.ToString).ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("PID03_" + i.ToString).ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("PID04_" + i.ToString).ToString)
                        sw.Write(sReference)
                        sw.Write(rdr("PID05_" + i.ToString).ToString)
                        sw.Write(sPromisedDate)

                    Next
                    nPOLines += 1
                    ' CDbl throws on a DBNull value, so PO102 and PO104 must be non-null numbers
                    ' on every row. For example, two rows with PO102 of 2 and 3 give nPOLines 2
                    ' and nTotalPrice 5, and CTT is written as CTT~2~5.
                    nTotalPrice += CDbl(rdr("PO102"))
                    nPreviousTotalPrice += CDbl(rdr("PO104"))

                    ' Cleared after the first row, so later rows write only PO1 and PID segments.
                    bisHeader = False
                End While

                ' The trailer is written even when the reader had no rows. In that case it is
                ' CTT~0~0, then AMT~ZZ~0, then SE with a count of 3, one each for CTT, AMT and SE,
                ' with no ISA, GS or ST before it.
                nIteration += 1

                sw.WriteLine()
                sw.Write("CTT")
                sw.Write(sReference)
                sw.Write(nPOLines.ToString)
                sw.Write(sReference)
                ' CTT carries the line count and the sum of PO102. AMT ZZ carries the sum of
                ' PO104. Both numbers are written in the invariant culture, with a period.
                sw.Write(nTotalPrice.ToString(System.Globalization.CultureInfo.InvariantCulture))
                sw.Write(sPromisedDate)

                nIteration += 1

                sw.WriteLine()
                sw.Write("AMT")
                sw.Write(sReference)
                sw.Write("ZZ")
                sw.Write(sReference)
                sw.Write(nPreviousTotalPrice.ToString(System.Globalization.CultureInfo.InvariantCulture))
                sw.Write(sPromisedDate)

                nIteration += 1

                sw.WriteLine()
                sw.Write("SE")
                sw.Write(sReference)
                ' SE01 is the nIteration total built up through the loop and the trailer.
                sw.Write(nIteration.ToString)
                sw.Write(sReference)
                sw.Write("900478019")
                sw.Write(sPromisedDate)

                sw.WriteLine()
                sw.Write("GE")
                sw.Write(sReference)
                ' GE01 and IEA01 are fixed at 1, matching the single ST written inside the single
                ' GS, and the single GS inside the single ISA.
                sw.Write("1")
                sw.Write(sReference)
                sw.Write("900478019")
                sw.Write(sPromisedDate)

                sw.WriteLine()
                sw.Write("IEA")
                sw.Write(sReference)
                sw.Write("1")
                sw.Write(sReference)
                sw.Write("900478019")
                sw.Write(sPromisedDate)

                ' Checked after the loop, while the reader is still open inside the Using block.
                ' This flag alone decides whether the file is uploaded.
                If rdr.HasRows Then
                    bHasdata = True
                End If

            End Using

            cn.Close()


            ' The upload comes after the Using block, so the writer has already flushed and closed
            ' the file. When no rows came back, the archive file stays on disk but is not sent.
            If bHasdata Then
                Call FTPFile(cVendor, sArchiveFileName, sVendorFileName, False)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Always True, so callers cannot use it to skip CreateFile. The row check inside CreateFile is
    ''' what decides whether anything is uploaded.
    ''' </summary>
    Public Function DataExists() As Boolean Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.DataExists
        Return True
    End Function

    ''' <summary>
    ''' Prefixes the stored PO number. For example, PO number 12345 gives "PO12345". Before
    ''' Initialize, sPONumber is Nothing, and VB concatenation turns that into just "PO".
    ''' </summary>
    Public Function FileName() As String Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.FileName
        Return "PO" & sPONumber
    End Function

    ''' <summary>
    ''' Stores the data access object, the PO number and the directory, then calls GetUserSettings
    ''' with the current user's name. Every PO-specific member depends on the number stored here.
    ''' </summary>
    Public Sub Initialize(ByVal dataAccess As ZALDETIA.SchedulerNET.BaseDataAccess, ByVal PONumber As String, ByVal sDirectory As String) Implements ZALDETIA.SchedulerNET.IPuchaseOrderIntegrationFile.Initialize
        pDataAccess = dataAccess
        sPONumber = PONumber
        sDir = sDirectory
        GetUserSettings(pDataAccess.User.UserName)
    End Sub

End Class
