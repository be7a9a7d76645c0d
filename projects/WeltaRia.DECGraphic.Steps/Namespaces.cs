// Namespaces 023 imports and takes nothing from.
namespace ZALDETIA.Configurator.BusinessLogic { }
namespace WeltaRia.AppConfig { }
