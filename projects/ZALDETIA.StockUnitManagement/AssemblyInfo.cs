// The stock unit compare results are internal; their test calls them directly.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ZALDETIA.StockUnitManagement.Tests")]
