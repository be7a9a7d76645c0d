// The namespaces this project's window classes import that no project declares; the names they use from
// them are declared where their callers find them.
global using ObjectBaseConstants = TormeVex;
global using WeltaRia.WebServicesCommon;

namespace WeltaRia.Framework.Dimensions { }
namespace WeltaRia.Framework.ProductConfiguration { }
namespace WeltaRia.Framework.Mulls { }
namespace WeltaRia.Framework.WindowComponents { }
namespace WeltaRia.PKConstants.DivisionOption { }
namespace WeltaRia.PKConstants.Facing { }
namespace ZALDETIA.Services.PKError { }
namespace ZALDETIA.Services.WebServices { }
namespace ZALDETIA.PlusInterface.Cache { }
namespace ZALDETIA.DataAccessInterface { }
namespace ZALDETIA.Wrapper.VectorDraw { }
namespace ZALDETIA.TraceTool { }
namespace TormeVex.TraceTool { }
namespace ZALDETIA.StockUnitsDataAccess { }
namespace ZALDETIA.RenderControlLibrary { }
namespace ZALDETIA.RenderControl { }
namespace ZALDETIA.Interface { }
namespace ZALDETIA.DataAccess { }
namespace ZALDETIA.ComposeCommonLibrary { }
namespace ZALDETIA.ClassLibrary { }
