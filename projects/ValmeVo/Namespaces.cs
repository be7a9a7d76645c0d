// Namespaces that ValmeVo's steps import and that no built project declares.
namespace ZALDETIA.Configurator { }
namespace ZALDETIA.Configurator.Workstep { }
namespace ZALDETIA.ProgrammingPoints { }
namespace ZALDETIA.ErrorHandler.ClassError { }
