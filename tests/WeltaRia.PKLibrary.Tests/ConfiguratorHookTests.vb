' Checks two hooks that PK library 205's transform logic overrides, with the class loaded by name
' through the class factory: the step set chosen for a window, and how linked answers chain after
' a question changes. StepSetFor builds a factory and sets the transform's client late-bound. It
' then puts a window under a windowset and a group that carries the configurator context, and asks
' for steps. The linked-answer test supplies attribute rows through a stub data access instead of
' a database.
Imports System.IO
Imports TormeVex
Imports WeltaRia
Imports Xunit

''' <summary>
''' The configurator's hooks as a PK's transform logic (over the generated transform logic,
''' in PK library 205) overrides them, the class created by the class factory.
''' </summary>
Public Class ConfiguratorHookTests

    ''' <summary>
    ''' Goes four levels up from the test's base directory to bin, the same folder ClassFactoryTests
    ''' uses as the client folder.
    ''' </summary>
    Private Shared ReadOnly BuildOutput As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"))

    Private Shared Function StepSetFor(ByVal context As WebConfiguratorContext, ByVal client As ClientInfo) As Integer
        Dim factory As New TelvoTia
        ' Uses the same Initialize arguments as ClassFactoryTests.NewFactory; each call makes a
        ' new factory, so each case gets its own transform object.
        factory.Initialize(False, Nothing, BuildOutput, "Company", BuildOutput, Nothing, CompiledPKDLLTypes.VBNET, Nothing, Nothing,
                           -1, False, False, String.Empty, False, False, PKCacheLogLevels.None, False)
        Dim transform As Object = factory.GetObject("pklibrary", "205", "PkTransformLogic", 0)
        transform.clientInfo = client
        Dim group As New WindowGroup With {.WebContext = context}
        Dim windowset As New Windowset With {.ParentWindowGroup = group}
        ' The context is set only on the group, so the transform can reach it only through the
        ' unit's parent chain.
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
        ' Only the integration ID differs from the case above, and that alone moves the step set
        ' from 10 to 6.
        Assert.Equal(6, StepSetFor(WebConfiguratorContext.eModelConstruction, otherClient))
        ' With no client the model builder keeps the configurator's step set.
        Assert.Equal(0, StepSetFor(WebConfiguratorContext.eModelConstruction, Nothing))
    End Sub

    <Fact>
    Public Sub AnAnswerLinkedToAnAnswerThatLinksBackIsSelectedAndTheChainEnds()
        Dim transform As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "205", "PkTransformLogic", 0)
        Dim data As New DimensionLineTests.ImperialDataAccess
        ' Clear glass takes the black spacer, whose row points back at clear glass.
        data.Attributes("11|Glass Type|Clear") = "Glass::Spacer::Black"
        ' The two rows link to each other and form a cycle; the assertions below show the chain
        ' ends with both answers in place.
        data.Attributes("11|Spacer|Black") = "Glass::Glass Type::Clear"
        Dim glassType As New Question With {.BackendName = "Glass Type"}
        glassType.Answers.Add(New Answer With {.BackendName = "Clear"})
        glassType.CurrentAnswer = glassType.Answers(0)
        Dim spacer As New Question With {.BackendName = "Spacer"}
        spacer.Answers.Add(New Answer With {.BackendName = "Black"})
        Dim group As New QuestionGroup With {.BackendName = "Glass"}
        group.Questions.Add(glassType)
        group.Questions.Add(spacer)
        Dim unit As New Window With {.DataAccess = data}
        unit.QuestionGroups.Add(group)

        transform.AfterWindowQuestionChangeLogic(glassType, glassType, unit)

        Assert.Equal("Black", spacer.CurrentAnswerBackendName)
        Assert.Equal("Clear", glassType.CurrentAnswerBackendName)
    End Sub

End Class
