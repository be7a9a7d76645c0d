// Namespaces that the C# files import and that no project declares: nothing in these files is taken
// from them, so they stand empty, as the using lines need.
namespace ZALDETIA.DataAccess.BusinessObjects { }
namespace ZALDETIA.BusinessObjectInterfaces.ParadigmWindows { }
namespace ZALDETIA.DataAccessInterface.BusinessObjectHelperClasses { }
namespace ZALDETIA.PricingLibrary { }
namespace ZALDETIA.RenderControl { }
namespace ZALDETIA.PK2 { }
namespace TormeVex.CommonDBFunctions { }
namespace TormeVex.CommonExtended.BusinessObjectHelperClasses { }
namespace TormeVex.DataFunctions { }
namespace TormeVex.ParadigmPlusHelpers { }
namespace Paradigm_Windows_Classes.Checkout { }
namespace WeltaRia.AdminInterface { }
namespace WeltaRia.DataAccessInterface { }
namespace WeltaRia.ReportProcess { }
namespace WeltaRia.UserInformation { }
namespace WeltaRia.ObjectManager { }
namespace WeltaRia.Library { }
namespace WeltaRia.VSAInformation { }
namespace WeltaRia.WindowClassLibrary { }
namespace WeltaRia.Interface { }
namespace WeltaRia.CommonLibrary { }
namespace WeltaRia.PKLibrary.ClassLibrary { }
namespace CxSOAPImport { }
namespace CxSOAPImportServer { }
namespace OleDbAdapter { }
namespace SharedLibrary { }
