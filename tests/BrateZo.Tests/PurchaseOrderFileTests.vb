' Runs the BrateZo purchase-order integrations against a scratch folder and a local FTP receiver.
' A shared constructor builds the folder, the vendor archive subfolders and the encrypted settings
' once. Each test instance makes that folder current, and Dispose restores the previous one. Tests
' either load an integration class by name or call the file helpers directly, then check the
' archive folder or what the receiver got.
Imports System.IO
Imports System.Reflection
Imports BrateZo
Imports Xunit
Imports ZALDETIA.SchedulerNET

''' <summary>
''' The plug-ins read MilenixSettings.config.enc from the current folder when they are created:
''' every test runs in one scratch folder that holds an encrypted settings file naming a user with
''' the right, one without it, and the vendors' archive folders and FTP server on this machine.
''' </summary>
Public Class PurchaseOrderFileTests
    Implements IDisposable

    ''' <summary>
    ''' The process id keeps parallel test runs from sharing one scratch folder.
    ''' </summary>
    Private Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "BrateZo.Tests." & Process.GetCurrentProcess().Id)
    ''' <summary>
    ''' The port is chosen once, written into vendor 11710's FTPServer setting, and later given to
    ''' FtpReceiver so the two agree.
    ''' </summary>
    Private Shared ReadOnly FtpPort As Integer = FtpReceiver.FreePort()
    Private ReadOnly previousFolder As String = Directory.GetCurrentDirectory()

    Shared Sub New()
        Directory.CreateDirectory(Path.Combine(Folder, "Screenco"))
        Directory.CreateDirectory(Path.Combine(Folder, "Crystal"))
        Dim settings As String =
            "<CONFIGURATION>" &
            "<GlobalSettings><config UsedForTesting=""true""/></GlobalSettings>" &
            "<Applications><Application Key=""BrateZo""><Setting CredentialKey=""POUser""/>" &
            "<User Key=""buyer"" BrateZo_CanUse=""true""/><User Key=""clerk"" BrateZo_CanUse=""false""/></Application>" &
            "<Application Key=""Vendors"">" &
            "<Vendor Key=""10430"" ArchivePath=""" & Path.Combine(Folder, "Screenco") & """/>" &
            "<Vendor Key=""11710"" ArchivePath=""" & Path.Combine(Folder, "Crystal") & """ FTPServer=""127.0.0.1:" & FtpPort & "/in"" FTPUser=""po"" FTPPassword=""pw""/>" &
            "</Application></Applications>" &
            "<Credentials><Credential Key=""POUser"" TrustedConnection=""False"" UserID=""po"" Password=""pw""/></Credentials>" &
            "<ConnectionSettings><ConnectionSetting Key=""Current_Milenix"" Server=""127.0.0.1"" Database=""Milenix""/></ConnectionSettings>" &
            "</CONFIGURATION>"
        Call New TormeVex.Security.Encryption().Encrypt(settings, Path.Combine(Folder, "MilenixSettings.config.enc"))
    End Sub

    Public Sub New()
        ' xUnit makes a new instance per test, so every test starts in the scratch folder where
        ' the plug-ins look for their settings.
        Directory.SetCurrentDirectory(Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.SetCurrentDirectory(previousFolder)
    End Sub

    ''' <summary>The scheduler's purchasing creates the configured class by name and hands it its data access.</summary>
    Private Shared Function LoadIntegration(className As String, userName As String) As IPuchaseOrderIntegrationFile
        ' CreateInstance ignores case here, so "brateZo.screenco" and "BrateZo.Screenco" both
        ' resolve.
        Dim integration = CType(Assembly.Load("BrateZo").CreateInstance(className, True), IPuchaseOrderIntegrationFile)
        ' The integration is initialized for order "4512", with the scratch folder as its path.
        integration.Initialize(New BaseDataAccess With {.User = New ZALDETIA.User.clsUser With {.UserName = userName}}, "4512", Folder)
        Return integration
    End Function

    <Fact>
    Public Sub ScreencoOpensThePermittedUsersOrderFileInTheVendorArchiveAndStopsAtTheMilenixDatabase()
        ' "Buyer" differs in case from the settings key "buyer"; the test expects it to be
        ' recognised anyway.
        Dim integration = LoadIntegration("brateZo.screenco", "Buyer")

        Assert.True(integration.DataExists())
        Assert.Equal("PO4512", integration.FileName())
        Assert.Throws(Of SqlClient.SqlException)(Sub() integration.CreateFile("PO4512"))
        ' The archived name is "PO4512_", then fourteen digits, then ".edi".
        Assert.Contains(Directory.GetFiles(Path.Combine(Folder, "Screenco")), Function(f) Text.RegularExpressions.Regex.IsMatch(Path.GetFileName(f), "^PO4512_\d{14}\.edi$"))
    End Sub

    <Fact>
    Public Sub AUserWithoutTheRightOrUnknownToTheSettingsGetsNoFile()
        Dim archived As Integer = Directory.GetFiles(Path.Combine(Folder, "Screenco")).Length

        ' "clerk" has BrateZo_CanUse false, and "visitor" is absent from the settings.
        For Each userName In {"clerk", "visitor"}
            LoadIntegration("BrateZo.Screenco", userName).CreateFile("PO4512")
        Next

        ' An unchanged count shows that neither call wrote to the archive.
        Assert.Equal(archived, Directory.GetFiles(Path.Combine(Folder, "Screenco")).Length)
    End Sub

    <Fact>
    Public Sub AnOrderFileGoesFromTheVendorArchiveToTheVendorsFtpFolderUnderTheVendorsName()
        loadConfig()
        GetFileNames("PO4512", ".xml")
        ' The order file must already be in vendor 11710's archive for FTPFile to send it.
        File.WriteAllText(Path.Combine(GetArchiveFilePath("11710"), sArchiveFileName), "<Recordset />")

        ' The receiver is listening before the upload begins, and disposing it stops the listener.
        Using server As New FtpReceiver(FtpPort)
            FTPFile("11710", sArchiveFileName, sVendorFileName, False)
            ' The key joins the "/in" folder from FTPServer with the vendor file name.
            Assert.Equal("<Recordset />", server.Received("/in/PO4512.xml"))
        End Using
    End Sub
End Class
