Imports System.IO
Imports WeltaRia
Imports Xunit

Public Class ClassFactoryTests

    ''' <summary>The build's output folder (bin/ at the repository root), as an installed client folder.</summary>
    Private Shared ReadOnly BuildOutput As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"))

    ''' <summary>
    ''' The factory as the configurator's data access starts it over the client folder: unversioned
    ''' PK DLLs (PK version -1), VB.NET compiled, no cache.
    ''' </summary>
    Friend Shared Function NewFactory() As TelvoTia
        Dim factory As New TelvoTia
        factory.Initialize(False, Nothing, BuildOutput, "Company", BuildOutput, Nothing, CompiledPKDLLTypes.VBNET, Nothing, Nothing,
                           -1, False, False, String.Empty, False, False, PKCacheLogLevels.None, False)
        Return factory
    End Function

    <Fact>
    Public Sub LoadsAPKLibraryClassFromTheBuildOutputByLibraryIDAndClassName()
        Dim factory = NewFactory()

        Dim library = factory.GetObject("pklibrary", "1011", "WindowQuestionFiltering_Service", 0)

        Assert.IsAssignableFrom(Of AVSAPKLibrary)(library)
        Assert.Equal("WeltaRia.PKLibrary.WindowQuestionFiltering_Service", library.GetType().FullName)
        ' The factory looks for PK<ID>.dll in the client folder's library folder.
        Dim missing = Assert.Throws(Of Exception)(Function() factory.GetObject("pklibrary", "9999", "Pricing", 0))
        Assert.Contains("\library\", missing.Message)
        Assert.EndsWith("PK9999.*dll", missing.Message)
    End Sub

    <Fact>
    Public Sub LoadsTheCSharpPricingClassesFromTheirOwnLibraryIDs()
        Dim factory = NewFactory()

        Dim pricing = factory.GetObject("pklibrary", "1021", "Pricing_JK_2020", 0)

        Assert.Equal("WeltaRia.PKLibrary.Pricing_JK_2020", pricing.GetType().FullName)
        ' Its custom mull calculator claims no function: the flag keeps what the caller passed.
        Dim found As Boolean = False
        Assert.Equal(0.0F, DirectCast(pricing, VSAPKLibrary).CustomMullValue("AnyFunction", Nothing, New Mull, found))
        Assert.False(found)
    End Sub

End Class
