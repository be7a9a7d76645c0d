// The editor data access (WeltaRiaEditor.Data.EditorRemoteDataAccess) calls the internal DiscountCodeDataAccess, which the editor's files give this assembly.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("WeltaRiaEditor")]
