// Namespaces WeltaRia.DECGraphic.Steps imports and takes nothing from.
namespace ZALDETIA.Configurator.BusinessLogic { }
namespace WeltaRia.AppConfig { }
