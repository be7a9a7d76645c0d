using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("ZALDETIA.FENMEROConnectivityTests.Tests")]
