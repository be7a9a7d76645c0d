// Namespaces the BOM Generator's files import and take nothing from; no given file declares them.
namespace ZALDETIA.AdvancedPoints { }
namespace ERwin.Util { }
namespace ZALDETIA.BOMGenerator.Logic.Data { }
