Imports System.IO
Imports Xunit

''' <summary>
''' Module1 reads its settings once a process, so this file's settings are read in a domain of
''' their own: a setting that follows a nested group keeps its own key.
''' </summary>
Public Class SettingsOrderTests

    <Fact>
    Public Sub ASettingAfterTheMachinesGroupKeepsItsApplicationKey()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "JalriRix.Order." & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Call New TormeVex.Security.Encryption().Encrypt(
            "<CONFIGURATION><GlobalSettings/><Applications><Application Key=""JalriRix"">" &
            "<Machines><Machine Key=""12"" MachinePath=""saw.csv""/></Machines><Setting Debug=""True""/>" &
            "</Application></Applications></CONFIGURATION>", Path.Combine(folder, "MilenixSettings.config.enc"))
        Dim previous As String = Directory.GetCurrentDirectory()
        Dim domain As AppDomain = AppDomain.CreateDomain("JalriRix settings", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            Directory.SetCurrentDirectory(folder)
            domain.DoCallBack(AddressOf ReadSettings)
            Assert.Equal("saw.csv|True", domain.GetData("settings"))
        Finally
            Directory.SetCurrentDirectory(previous)
            AppDomain.Unload(domain)
            Directory.Delete(folder, True)
        End Try
    End Sub

    Private Shared Sub ReadSettings()
        AppDomain.CurrentDomain.SetData("settings", getMachinePath("12") & "|" & getDebugFlag().ToString())
    End Sub

End Class
