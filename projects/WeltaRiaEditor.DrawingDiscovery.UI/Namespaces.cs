// The namespaces the files import and no part declares.
namespace ZALDETIA.BusinessLogic { }
namespace ZALDETIA.DataAccess { }
namespace ZALDETIA.RuleBuilder { }
namespace ZALDETIA.ZalnoTix.TemplatesLogicCore { }
