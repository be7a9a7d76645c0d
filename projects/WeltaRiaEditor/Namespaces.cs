// Namespaces that 273's files import and that no built project declares: nothing in these files
// is taken from them, so they stand empty, as the using lines need.
namespace ZALDETIA.Language { }
namespace ZALDETIA.Services.Data { }
namespace WeltaRiaEditor.Logging { }
namespace ZALDETIA.WebServices.Common.Utilities { }
namespace ZALDETIA.Services.MessageFormats { }
namespace PKTools2015.Classes.BusinessLogic.BOM.Managers { }
namespace PKTools2015.Classes.BusinessLogic.Rules.Managers { }
namespace WeltaRiaEditor.CommonLibrary.Classes { }
namespace WeltaRiaEditor.CommonLibrary.Interfaces { }
namespace WeltaRiaEditor.CommonLibrary.Enums { }
namespace WeltaRiaEditor.CommonLibrary.Globalization { }
namespace ZALDETIA.TFLBusinessLogic { }
namespace ZALDETIA.DataServices { }
namespace WeltaRia.BusinessLogic.Participants
{
    /// <summary>The participants' entity collection that 273's rule helpers name by an alias (they use no member of it).</summary>
    public class EntityCollection { }
}
namespace ZALDETIA.PKTools.DBInterface { }
namespace ZALDETIA.PKTools.DBInterface.RecordsV2 { }
