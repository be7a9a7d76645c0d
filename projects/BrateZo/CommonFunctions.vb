Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Xml

''' <summary>
''' What the vendor purchase order plug-ins share, which no given file holds: written from their calls.
''' The settings come from MilenixSettings.config.enc in the current folder (the encrypted site
''' settings the other Milenix integrations read): GlobalSettings, the BrateZo application (its
''' CredentialKey and one User element per user name with that user's settings, e.g.
''' &lt;User Key="jsmith" BrateZo_CanUse="true"/&gt;) and the Vendors application (one Vendor element per
''' vendor code with its ArchivePath, WebServiceUrl, FTPServer, FTPUser and FTPPassword), read into
''' dotted keys such as "Application.Vendors.11710.ArchivePath".
''' </summary>
Public Module CommonFunctions

    Public configValues As New Dictionary(Of String, String)
    ''' <summary>The settings of the user GetUserSettings read last, by name, e.g. "BrateZo_CanUse".</summary>
    Public securitySettings As New Dictionary(Of String, String)
    ''' <summary>The file's name in the vendor's archive folder, set by GetFileNames.</summary>
    Public sArchiveFileName As String = ""
    ''' <summary>The file's name on the vendor's server, set by GetFileNames.</summary>
    Public sVendorFileName As String = ""

    Private configPrefix As New List(Of String)
    Private xSettings As New XmlDocument

    Public Sub loadConfig()
        xSettings.LoadXml(New TormeVex.Security.Encryption().Decrypt("MilenixSettings.config.enc"))
        addConfigSettings(xSettings.SelectSingleNode("/CONFIGURATION/GlobalSettings"))
        addConfigSettings(xSettings.SelectSingleNode("/CONFIGURATION/Applications/Application[@Key='BrateZo']"))
        addConfigSettings(xSettings.SelectSingleNode("/CONFIGURATION/Applications/Application[@Key='Vendors']"))
    End Sub

    ''' <summary>
    ''' Each attribute of each child becomes a key of the node names, the parent's Key, the child's
    ''' Key and the attribute's name, as the other Milenix integrations read their settings.
    ''' </summary>
    Private Sub addConfigSettings(node As XmlNode, Optional recursive As Boolean = False)
        If node Is Nothing Then Return
        If recursive = False Then configPrefix.Clear()
        configPrefix.Add(node.Name)
        Dim lookup As String
        For Each n As XmlNode In node.SelectNodes("*")
            For Each attr As XmlAttribute In n.Attributes
                lookup = String.Join(".", configPrefix.ToArray)
                If n.ParentNode.Attributes("Key") IsNot Nothing Then lookup &= "." & n.ParentNode.Attributes("Key").Value
                If n.Attributes("Key") IsNot Nothing Then lookup &= "." & n.Attributes("Key").Value
                lookup &= "." & attr.Name
                configValues(lookup) = attr.Value
            Next
            If n.HasChildNodes Then addConfigSettings(n, True)
        Next
        configPrefix.RemoveAt(configPrefix.Count - 1)
    End Sub

    ''' <summary>The Milenix database of the BrateZo application's credential.</summary>
    Public Function getMilenixConnectionString() As String
        Dim credential As XmlNode = xSettings.SelectSingleNode("/CONFIGURATION/Credentials/Credential[@Key='" & configValues("Application.BrateZo.CredentialKey") & "']")
        Dim settings As XmlNode = xSettings.SelectSingleNode("/CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Current_Milenix']")
        Dim connectionString As String = "Server=" & settings.Attributes("Server").InnerText & ";Database=" & settings.Attributes("Database").InnerText
        If Boolean.Parse(credential.Attributes("TrustedConnection").InnerText) Then
            connectionString &= ";Trusted_Connection=True"
        Else
            connectionString &= ";uid=" & credential.Attributes("UserID").InnerText & ";Password=" & credential.Attributes("Password").InnerText
        End If
        Return connectionString & ";Application Name=BrateZo"
    End Function

    ''' <summary>Reads the named user's settings (none for a user the settings don't name).</summary>
    Public Sub GetUserSettings(UserName As String)
        securitySettings.Clear()
        For Each user As XmlNode In xSettings.SelectNodes("/CONFIGURATION/Applications/Application[@Key='BrateZo']/User")
            If user.Attributes("Key") IsNot Nothing AndAlso String.Equals(user.Attributes("Key").Value, UserName, StringComparison.OrdinalIgnoreCase) Then
                For Each attr As XmlAttribute In user.Attributes
                    If attr.Name <> "Key" Then securitySettings(attr.Name) = attr.Value
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' The vendor's file is the chosen name with the extension, e.g. "PO4512.xml"; its archive copy
    ''' adds the time it was written, e.g. "PO4512_20240131142500.xml", so an order sent again keeps
    ''' its earlier files.
    ''' </summary>
    Public Sub GetFileNames(FileName As String, Extension As String)
        sVendorFileName = FileName & Extension
        sArchiveFileName = FileName & "_" & Date.Now.ToString("yyyyMMddHHmmss") & Extension
    End Sub

    ''' <summary>The vendor's archive folder.</summary>
    Public Function GetArchiveFilePath(Vendor As String) As String
        Return configValues("Application.Vendors." & Vendor & ".ArchivePath")
    End Function

    ''' <summary>
    ''' Sends the archived file to the vendor's FTP server (FTPServer: a host, with a folder after a
    ''' slash if any) under the vendor's file name; EnableSsl sends it over FTPS.
    ''' </summary>
    Public Sub FTPFile(Vendor As String, ArchiveFileName As String, VendorFileName As String, EnableSsl As Boolean)
        Dim key As String = "Application.Vendors." & Vendor & "."
        Dim request As FtpWebRequest = CType(WebRequest.Create("ftp://" & configValues(key & "FTPServer").TrimEnd("/"c) & "/" & VendorFileName), FtpWebRequest)
        request.Method = WebRequestMethods.Ftp.UploadFile
        request.Credentials = New NetworkCredential(configValues(key & "FTPUser"), configValues(key & "FTPPassword"))
        request.EnableSsl = EnableSsl
        Dim content As Byte() = File.ReadAllBytes(Path.Combine(GetArchiveFilePath(Vendor), ArchiveFileName))
        request.ContentLength = content.Length
        Using stream As Stream = request.GetRequestStream()
            stream.Write(content, 0, content.Length)
        End Using
        request.GetResponse().Close()
    End Sub

    ''' <summary>Sets the promised dates of the order's lines (the Milenix database's procedure).</summary>
    Public Sub ChangePromisedDates(PONumber As String)
        RunOrderProcedure("[FENMERO].[POEDI_Change-PromisedDates]", PONumber)
    End Sub

    ''' <summary>Rounds the order's fractional quantities up to whole units (the Milenix database's procedure).</summary>
    Public Sub RoundUpFractionalQuantities(PONumber As String)
        RunOrderProcedure("[FENMERO].[POEDI_RoundUp-FractionalQuantities]", PONumber)
    End Sub

    Private Sub RunOrderProcedure(Procedure As String, PONumber As String)
        Using conn As New SqlConnection(getMilenixConnectionString())
            Dim comm As New SqlCommand(Procedure, conn)
            comm.CommandType = CommandType.StoredProcedure
            comm.CommandTimeout = 300
            comm.Parameters.AddWithValue("@PONumber", PONumber)
            conn.Open()
            comm.ExecuteNonQuery()
        End Using
    End Sub

End Module
