using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("WeltaRia.BaseCampDealerIntegration.Tests")]
