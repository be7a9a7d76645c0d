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
// Namespaces that 274's lock classes and IEditorDataAccess import and that no built project
// declares: the types those files take from them are written in the namespaces their callers name.
namespace WeltaRiaEditor.UIBusinessLogic { }
namespace TormeVex.CommonExceptions { }
namespace TormeVex.MarketingTexts { }
namespace TormeVex.NFRC { }
namespace WeltaRia.Discounts { }
namespace WeltaRia.QuestionAnswerLogic.ManualMullMappings { }
namespace WeltaRia.QuestionAnswerLogic.ProductListQuestionMapping { }
namespace WeltaRia.QuestionAnswerLogic.StandardSizeRecommendation { }
namespace WeltaRiaEditor.ClientDiscounts { }
namespace WeltaRiaEditor.ImportStepSets { }
namespace WeltaRiaEditor.Templates { }
namespace ZALDETIA.PricingBom { }
namespace ZALDETIA.Touchquote.Edit.Core.Models { }
namespace ZALDETIA.ClientDiscounts { }
namespace WeltaRiaNet.EntryDoors.DoorEdml { }
namespace WeltaRiaNet.EntryDoors.EDMLData.DoorEdml { }
namespace WeltaRiaNet.Grilles { }
namespace WeltaRiaNet.Looks { }
