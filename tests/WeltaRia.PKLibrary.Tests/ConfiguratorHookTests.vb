Imports System.IO
Imports TormeVex
Imports WeltaRia
Imports Xunit

''' <summary>
''' The configurator's hooks as a PK's transform logic (093, over 047's generated transform logic,
''' in PK library 205) overrides them, the class created by the class factory.
''' </summary>
Public Class ConfiguratorHookTests

    Private Shared ReadOnly BuildOutput As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"))

    Private Shared Function StepSetFor(ByVal context As WebConfiguratorContext, ByVal client As ClientInfo) As Integer
        Dim factory As New TelvoTia
        factory.Initialize(False, Nothing, BuildOutput, "Company", BuildOutput, Nothing, CompiledPKDLLTypes.VBNET, Nothing, Nothing,
                           -1, False, False, String.Empty, False, False, PKCacheLogLevels.None, False)
        Dim transform As Object = factory.GetObject("pklibrary", "205", "PkTransformLogic", 0)
        transform.clientInfo = client
        Dim group As New WindowGroup With {.WebContext = context}
        Dim windowset As New Windowset With {.ParentWindowGroup = group}
        Dim unit As New Window With {.ParentWindowset = windowset}
        Dim results As New GetStepsForConfigurationResults
        transform.GetStepsForWindow(New GetStepsForConfigurationParams, results, unit)
        Return results.StepSetID
    End Function

    <Fact>
    Public Sub TheStepSetFollowsTheConfiguratorAndTheModelBuildersClient()
        Dim namedClient As New ClientInfo With {.ClientID = Guid.NewGuid(), .IntegrationID = "290350"}
        Dim otherClient As New ClientInfo With {.ClientID = Guid.NewGuid(), .IntegrationID = "1"}

        Assert.Equal(5, StepSetFor(WebConfiguratorContext.e5SeriesPartConfigurator, Nothing))
        Assert.Equal(10, StepSetFor(WebConfiguratorContext.eModelConstruction, namedClient))
        Assert.Equal(6, StepSetFor(WebConfiguratorContext.eModelConstruction, otherClient))
        ' With no client the model builder keeps the configurator's step set.
        Assert.Equal(0, StepSetFor(WebConfiguratorContext.eModelConstruction, Nothing))
    End Sub

End Class
