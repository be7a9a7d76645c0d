[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ZALDETIA.PartsConfigurator.Data.Tests")]
