// Namespaces that part 106's steps import and that no part declares.
namespace ZALDETIA.Configurator { }
namespace ZALDETIA.Configurator.Workstep { }
namespace ZALDETIA.ProgrammingPoints { }
namespace ZALDETIA.ErrorHandler.ClassError { }
