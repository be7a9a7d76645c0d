// Namespaces that the CallConfigurator pieces import and that no given file declares; the types the
// pieces use from them are declared where their callers' other names put them.
namespace TormeVex.Assessments { }
namespace TormeVex.Attributes { }
namespace TormeVex.CommonData.MiscData { }
namespace TormeVex.CustomerRelations { }
namespace TormeVex.FormulaEvaluator { }
namespace TormeVex.Helpers { }
namespace TormeVex.InTouch { }
namespace TormeVex.KitItemPublishing.Persistence { }
namespace TormeVex.KitItemPublishing.Runtime { }
namespace TormeVex.KitItemPublishing.Variables { }
namespace TormeVex.ModelPersistence { }
namespace TormeVex.ModelRuntime { }
namespace TormeVex.Productivity { }
namespace TormeVex.TouchQuote { }
namespace TormeVex.Translations.ResourceNames { }
namespace TormeVex.Types { }
namespace TormeVex.Utilities { }
namespace WeltaRia.KitItemPublishing.Persistence { }
namespace WeltaRia.StandardAttributes { }
namespace WeltaRia.ProgrammingPoints.Translations { }
namespace ZALDETIA.ApplicationPreferences { }
namespace ZALDETIA.CommonAppObject { }
namespace ZALDETIA.Globals { }
namespace ZALDETIA.UserPerformance { }
