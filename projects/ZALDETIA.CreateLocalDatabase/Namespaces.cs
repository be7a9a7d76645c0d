// Namespaces ZALDETIA.CreateLocalDatabase's files import and that no built project declares publicly.
namespace ZALDETIA.Configurator { }
namespace ZALDETIA.Toolkits { }
namespace ZALDETIA.WebServices.PKFromConfig { }
namespace ZALDETIA.WebServicesCommon { }
