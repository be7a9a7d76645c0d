// Namespaces GarvaFen's programming points import that no project declares: nothing of them is used.
namespace ZALDETIA.Callout { }
namespace WeltaRia.ParagigmPlusLib.Functions { }
namespace WeltaRia.PricingEngine { }
namespace WeltaRia.SpecialRows { }
namespace WeltaRia.ProgrammingPoints.OperationsMenuEvents { }
namespace TormeVex.UnitConfigurator { }
