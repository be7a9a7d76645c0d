Imports System.Text
Imports System.Xml
Imports System.IO
Imports System.Diagnostics
Imports TormeVex

Public Module Module1 

    Public configValues As New Dictionary(Of String, String)
    Private configPrefix As New List(Of String)

    Dim xSettings As New XmlDocument

    ''' <summary>
    ''' Module constructor, which runs once before first use of any member. If decryption or XML
    ''' loading fails, every later access to the module throws TypeInitializationException for the
    ''' life of the process.
    ''' </summary>
    Sub New()
        '//We need to get settings from the MilenixSettings.config file
        '//this file is encrypted and must be decrypted to read the xml file
        Dim enc As New TormeVex.Security.Encryption
        Dim settingsXml As String = enc.Decrypt("MilenixSettings.config.enc")

        '//load the milenix settings file into a xmlDocument so we can parse the required content
        xSettings.LoadXml(settingsXml)

        '//load the configValues Dictionary with the settings found in the configuration file
        addConfigSettings(xSettings.SelectSingleNode("/CONFIGURATION/GlobalSettings"))
        addConfigSettings(xSettings.SelectSingleNode("/CONFIGURATION/Applications/Application[@Key='JalriRix']"))
    End Sub

    ''' <summary>
    ''' Each attribute of each child becomes a dotted key made of the node names, then the parent's
    ''' Key, then the child's Key, then the attribute name. For example, &lt;Application
    ''' Key="JalriRix"&gt;&lt;Setting Debug="True"/&gt;&lt;/Application&gt; gives
    ''' "Application.JalriRix.Debug" = "True". A later duplicate key overwrites the earlier value.
    ''' </summary>
    Private Sub addConfigSettings(node As XmlNode, Optional recursive As Boolean = False)
        '// A recursive function to load a section of the configuration file into the configVales dictionary. 
        '// This prepares data by adding a prefix to the setting name that is formatted like a config file 
        '// reference and can be dynamically used to set the property of an interface.
        If recursive = False Then configPrefix.Clear()
        configPrefix.Add(node.Name)
        Dim lookup As String
        For Each n As XmlNode In node
            ' Attributes is Nothing for text and comment nodes, so children are expected to be
            ' elements.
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

    Public Function getDebugFlag() As Boolean
        ' Gets debug flag from config file
        Dim bDebug As Boolean = False

        ' A missing or unparseable setting means debug is off. This is read again on every
        ' WriteDebugLog call.
        If configValues.ContainsKey("Application.JalriRix.Debug") Then
            '//get the property from the configuration file
            Boolean.TryParse(configValues.Item("Application.JalriRix.Debug").ToString, bDebug)
        End If

        Return bDebug
    End Function

    Public Function getMilenixSproc() As String
        'Resides in DB: MILENIX 
        Dim pFullXMLStoredProcedure As String = "[FENMERO].[MACHINE_Get-Data]"
        Return pFullXMLStoredProcedure
    End Function

    Public Function getMachinePath(MachineKey As String) As String
        Dim OutputFilePath As String

        Try
            ' A missing key throws KeyNotFoundException, which is logged, and the caller gets an
            ' empty path.
            OutputFilePath = configValues("Application.Machines." & MachineKey & ".MachinePath")
        Catch ex As Exception
            WriteExceptionLog(ex)
            OutputFilePath = ""
        End Try

        Return OutputFilePath
    End Function

    Public Function getMachineKey(OutputFilePath1 As String) As String
        Dim MachineKey As String

        Try
            Dim strFile As String = Path.GetFileNameWithoutExtension(OutputFilePath1)
            ' For example, "C:\out\ab12~~x.txt" gives "ab12~~x", then "12~~x", then the key "12".
            ' A name without "~~", or one shorter than two characters, throws and yields "".
            strFile = strFile.Substring(2, strFile.Length - 2) 'removes 1st two characters. 
            strFile = strFile.Substring(0, strFile.IndexOf("~~"))
            MachineKey = strFile
        Catch ex As Exception
            WriteExceptionLog(ex)
            MachineKey = ""
        End Try

        Return MachineKey
    End Function

    Public Function mGetMilenixConnectionString() As String
        'Resides in DB: Milenix

        'the connection string built in this function may contain a username and password,
        'this is okay, because the connection string is kept in encrypted configuration file.
        'do not move the connectionstring out of this file.

        'get credentials
        Dim credential As XmlNode = xSettings.SelectSingleNode("/CONFIGURATION/Credentials/Credential[@Key='" & configValues.Item("Application.JalriRix.CredentialKey") & "']")
        ' Implicit String-to-Boolean conversion. Text that is neither a Boolean nor a number
        ' throws.
        Dim useTrustedConnection As Boolean = credential.Attributes("TrustedConnection").InnerText
        'get connection settings
        Dim connectionSettingKey As String = "Current_Milenix"
        Dim settings As XmlNode = xSettings.SelectSingleNode("/CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='" & connectionSettingKey & "']")

        'build the connection string, specific to the machine integration, all machine integrations should utilize an individual credential key and connection setting key
        Dim myConnectionString As String
        myConnectionString = "Server=" & settings.Attributes("Server").InnerText
        myConnectionString &= ";Database=" & settings.Attributes("Database").InnerText
        If useTrustedConnection = True Then
            myConnectionString &= ";Trusted_Connection=True"
        Else
            myConnectionString &= ";uid=" & credential.Attributes("UserID").InnerText
            myConnectionString &= ";Password=" & credential.Attributes("Password").InnerText
        End If
        ' Marks this integration's sessions on the server.
        myConnectionString &= ";Application Name=" & "JalriRix"
        Return myConnectionString
    End Function

    Public Function mMakeDelimitedList(batchOrders As ArrayList, Optional strDelimiter As String = ",")
        'Converts Array Shape Data List 
        'Used when no delimiated list sproc exists
        'Requires Collection handling within After Insert SQL
        Dim strDelimitedData As String
        strDelimitedData = ""
        For i As Integer = 0 To batchOrders.Count - 1
            If i = 0 Then
                ' Late-bound, so each item must expose AssemblySequenceID. Items 10 and 11 give
                ' "10,11", and an empty list gives "".
                strDelimitedData = batchOrders(i).AssemblySequenceID
            Else
                strDelimitedData += strDelimiter & batchOrders(i).AssemblySequenceID
            End If
        Next
        Return strDelimitedData
    End Function

    Public Function mRemoveInvalidFileNameChars(ByVal strInput As String) As String
        Dim invalidChars() As Char = IO.Path.GetInvalidFileNameChars
        Dim strOutput As String = ""
        For Each c As Char In strInput.ToCharArray
            If Not invalidChars.Contains(c) Then strOutput &= c.ToString
        Next
        ' Trim also strips leading and trailing spaces, so the result may be empty.
        Return strOutput.Trim
    End Function

    Public Function mRemoveInvalidPathChars(ByVal strInput As String) As String
        ' Separators and drive colons are not in this set, so the directory structure survives.
        Dim invalidChars() As Char = IO.Path.GetInvalidPathChars
        Dim strOutput As String = ""
        For Each c As Char In strInput.ToCharArray
            If Not invalidChars.Contains(c) Then strOutput &= c.ToString
        Next
        Return strOutput.Trim
    End Function

#Region " Logging "

    ' Write exception to even logger.
    Public Function GetFormattedExceptionDataForLog(ByVal e As Exception) As String
        Dim sb As StringBuilder = New StringBuilder

        If e IsNot Nothing Then
            sb.AppendLine().AppendLine(DateTime.Now.ToString)
            sb.AppendLine("Message:")
            GetAllExceptionMessages(e, sb)
            sb.AppendLine().AppendLine("Stack Trace:")
            sb.AppendLine(e.StackTrace)
        End If

        Return sb.ToString()
    End Function

    Public Sub GetAllExceptionMessages(ByVal e As Exception, ByVal output As StringBuilder)
        output.AppendLine(e.Message)
        ' Messages are listed from the outermost exception to the innermost.
        If e.InnerException IsNot Nothing Then GetAllExceptionMessages(e.InnerException, output)
    End Sub

    Public Sub WriteLog(ByVal message As String, ByVal type As System.Diagnostics.EventLogEntryType)
        Dim source As String = "JalriRix"
        Dim log As String = "Application"

        ' Create an EventLog instance and assign its source.
        Try
            ' Creating an event source needs administrative rights. Failures propagate to the
            ' caller, and WriteExceptionLog and WriteDebugLog swallow them.
            If Not EventLog.SourceExists(source) Then
                EventLog.CreateEventSource(source, log)
            End If
            EventLog.WriteEntry(source, message, type)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub WriteLog(ByVal message As String)
        WriteLog(message, EventLogEntryType.Information)
    End Sub

    Public Sub WriteExceptionLog(ByVal e As Exception)
        ' Any failure while logging is discarded, so logging never breaks the caller.
        Try
            ' This is a relative name, resolved against the process's current directory. The debug
            ' file name works the same way.
            File.AppendAllText("JalriRixExceptions.txt", GetFormattedExceptionDataForLog(e))
            WriteLog(e.ToString, EventLogEntryType.Error)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub WriteDebugLog(ByVal functionName As String, ByVal messageText As String)
        ' Writes messageText to debug file
        Try
            If getDebugFlag() Then
                Dim sw As StreamWriter
                If Not (File.Exists("JalriRixDebug.txt")) Then
                    sw = New StreamWriter("JalriRixDebug.txt")
                Else
                    sw = File.AppendText("JalriRixDebug.txt")
                End If
                sw.WriteLine(Date.Now.ToString("MM/dd/yyyy hh:mm:ss.fff tt") & vbTab & functionName & vbTab & messageText)
                sw.Close()
                ' Each debug line also goes to the event log as Information.
                WriteLog("Function Name: " & functionName & vbNewLine & messageText)
            End If
        Catch ex As Exception
            WriteExceptionLog(ex)
        End Try
    End Sub

#End Region

End Module
