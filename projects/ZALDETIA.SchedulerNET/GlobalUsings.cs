// The vendor list stands once, in TormeVex (the server data access returns it); the inventory code names it plainly.
global using VendorLimitedInfoList = TormeVex.VendorLimitedInfoList;
// The archive's tables stand in the server data access; the archive form names them plainly.
global using TableToArchive = ZALDETIA.RemoteDataAccessSQL.TableToArchive;
