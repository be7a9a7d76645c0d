// A namespace that MBOMItem imports and that no part declares.
namespace ZALDETIA.ErrorHandler { }
