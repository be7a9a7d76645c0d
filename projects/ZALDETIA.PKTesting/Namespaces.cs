// A namespace that part 132's MBOMItem imports and that no part declares.
namespace ZALDETIA.ErrorHandler { }
