// 274's editor data access (WeltaRiaEditor.Data.EditorRemoteDataAccess) calls 274's own internal DiscountCodeDataAccess.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("WeltaRiaEditor")]
