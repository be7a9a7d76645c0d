// A namespace that MBOMItem imports and that no given file declares.
namespace ZALDETIA.ErrorHandler { }
