// Namespaces that FavoritesWindows imports and that no built project it references declares: it takes nothing from them.
namespace ZALDETIA.CentralizedContacts { }
namespace ZALDETIA.Interop { }
namespace ZALDETIA.SpecialOrder { }
namespace ZALDETIA.ErrorHandler { }
