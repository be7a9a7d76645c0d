// Namespaces that part 071's Form1 imports and that no part declares (they hold no type the
// quoting client uses yet); WeltaRia.ApplicationPrefs also names a class of the WeltaRia model,
// which this declaration hides from Form1's imports.
namespace WeltaRia.SpecialOrder.SpecialOrderBOM { }
namespace WeltaRia.SpecialOrder.SpecialOrderNumbering { }
namespace ZALDETIA.QuoteManagement.CopyQuote { }
namespace ZALDETIA.QuoteManagement.OldVersionDecoder { }
namespace ZALDETIA.HelperClasses.BOMGenerate { }
namespace ZALDETIA.ContactManagement.Convert { }
namespace ZALDETIA.ContactManagement.UIFactory { }
namespace TormeVexCap.Computable { }
namespace TormeVexCap.Conversions { }
namespace ZALDETIA.ExportManager.RequestOrderExport { }
namespace WeltaRia.CallOldConversion.AlloFactory { }
namespace ZALDETIA.BraberenUI.MasterControls { }
namespace TormeVex.ZALDETIAArrayList3NameSpace { }
namespace ZALDETIA.Workflow { }
namespace WeltaRia.ProgrammingPoints.VendorRemoteInterface { }
namespace WeltaRia.VendorRemoteInterface { }
namespace TormeVex.Variances { }
namespace WeltaRia.User { }
namespace TormeVex.StaticLookups { }
namespace ZALDETIA.ResourceSchedulingManagement { }
namespace ZALDETIA.ResourceScheduling { }
namespace WeltaRia.RemoteDataAccessSQL { }
namespace WeltaRia.ProgrammingPoints.RemoteDataAccessInterface { }
namespace WeltaRia.LocalDataAccess { }
namespace WeltaRia.ExtraPricing { }
namespace WeltaRia.ExportManager.Quote.QuoteExcel { }
namespace WeltaRia.DealerVendor.ClassProcess { }
namespace ZALDETIA.DataAccess { }
namespace WeltaRia.ClientApplication.CallOldParadigm { }
namespace TormeVex.CallOldParadigm { }
namespace WeltaRia.AutoloaderApp.AutoLoaderClass { }
namespace WeltaRia.ApplicationObject { }
namespace WeltaRia.ApplicationConfiguration { }
namespace WeltaRia.APricingOutputData { }
namespace WeltaRia.ApplicationPrefs { }
