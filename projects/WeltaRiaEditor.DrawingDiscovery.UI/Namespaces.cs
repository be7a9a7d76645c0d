// The namespaces the files import and no given file declares.
namespace ZALDETIA.BusinessLogic { }
namespace ZALDETIA.DataAccess { }
namespace ZALDETIA.RuleBuilder { }
namespace ZALDETIA.ZalnoTix.TemplatesLogicCore { }
