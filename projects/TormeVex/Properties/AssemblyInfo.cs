using System.Runtime.CompilerServices;

// The local data access's internal DBSecurity is built here (BrandsHelper uses it); clsDataAccess in
// ZALDETIA.LocalDataAccess uses it too.
[assembly: InternalsVisibleTo("ZALDETIA.LocalDataAccess")]
