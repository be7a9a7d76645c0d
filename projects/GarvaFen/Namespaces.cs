// Namespaces 044's programming points import that no part declares: nothing of them is used.
namespace ZALDETIA.Callout { }
namespace WeltaRia.ParagigmPlusLib.Functions { }
namespace WeltaRia.PricingEngine { }
namespace WeltaRia.SpecialRows { }
namespace WeltaRia.ProgrammingPoints.OperationsMenuEvents { }
namespace TormeVex.UnitConfigurator { }
