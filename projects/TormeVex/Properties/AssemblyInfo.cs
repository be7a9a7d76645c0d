using System.Runtime.CompilerServices;

// 101's internal DBSecurity is built here (BrandsHelper uses it); clsDataAccess in
// ZALDETIA.LocalDataAccess uses it too.
[assembly: InternalsVisibleTo("ZALDETIA.LocalDataAccess")]
