// Namespaces 015's files import and take nothing from; no part declares them.
namespace ZALDETIA.AdvancedPoints { }
namespace ERwin.Util { }
namespace ZALDETIA.BOMGenerator.Logic.Data { }
