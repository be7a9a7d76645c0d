using TormeVex;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    public partial class AddFormBusinessLogic
    {
        /// <summary>
        /// A window set of that ID from the brand's data access, or null when the brand or the
        /// window set is not there. The two flags are not read (nothing in the tree tells what they change).
        /// </summary>
        public AWindowset RetrieveChosenWindowsetObject(int WSID, int BrandID, AWindowGroup windowGroup, bool GatherWSIDOnly, bool AddingStackable = false)
        {
            IAppDataAccess dataAccess;
            if (AllDataAccess == null || !AllDataAccess.All.TryGetValue(BrandID, out dataAccess))
            {
                return null;
            }

            return dataAccess.GetWindowSet(WSID, false) as AWindowset;
        }

        /// <summary>The window set a product tree image names, by its ID and brand.</summary>
        public AWindowset RetrieveChosenWindowsetObject(WindowSetImages windowSetImage, AWindowGroup windowGroup, bool GatherWSIDOnly, bool AddingStackable)
        {
            return RetrieveChosenWindowsetObject(windowSetImage.WindowSetID, windowSetImage.BrandID, windowGroup, GatherWSIDOnly, AddingStackable);
        }

        /// <summary>
        /// A fully configured code (or a preset) replaces the group with the group saved in the
        /// code, on the code's brand; any other code of a window set the brand holds is a normal
        /// code, whose layout answers and window set are applied next.
        /// </summary>
        public PerformQuickCodeResult PerformQuickCode(QuickCode quickCode, ref AWindowGroup windowGroup, out bool newWindowGroup)
        {
            newWindowGroup = false;
            IAppDataAccess dataAccess;
            if (quickCode == null || !AllDataAccess.All.TryGetValue(quickCode.BrandID, out dataAccess))
            {
                return PerformQuickCodeResult.InvalidQuickCode;
            }

            switch (quickCode.QuickCodeType)
            {
                case QuickCodeTypes.FullyConfigured:
                case QuickCodeTypes.FullyConfigured1:
                case QuickCodeTypes.MyPreset:
                    var xml = dataAccess.GetQuickCodeXML(quickCode);
                    if (string.IsNullOrEmpty(xml))
                    {
                        return PerformQuickCodeResult.InvalidQuickCode;
                    }

                    var loaded = GetNewWindowGroupFromExistingGroup(dataAccess, windowGroup);
                    loaded.LoadSerialization(xml, true, true);
                    windowGroup = loaded;
                    newWindowGroup = true;
                    return PerformQuickCodeResult.OK;
                default:
                    return dataAccess.GetWindowSet(quickCode.WSID, false) is AWindowset
                        ? PerformQuickCodeResult.NormalQuickCode
                        : PerformQuickCodeResult.InvalidQuickCode;
            }
        }

        /// <summary>
        /// The code's window set with its number wide answered as the code says; null when the
        /// window set or that answer is missing. No standard is applied here (none is listed).
        /// </summary>
        public AWindowset ApplyLayoutQuestionsForNormalQuickCode(QuickCode quickCode, out StandardList standardsApplied)
        {
            standardsApplied = new StandardList();
            var windowset = RetrieveChosenWindowsetObject(quickCode.WSID, quickCode.BrandID, null, false, false);
            if (windowset == null)
            {
                return null;
            }

            foreach (Question question in windowset.LayoutQuestions)
            {
                if (question.LayoutQuestionType == LayoutQuestionTypes.NumberWide)
                {
                    var answer = question.Answers.Find(a => a.FloatValue == quickCode.NumberWide);
                    if (answer == null)
                    {
                        return null;
                    }

                    new BusinessLogicLayoutQuestions(AppObject, SkipDBFieldUpdateCheck).SetAnswer(question, answer.ID, windowset, AnsweredBy.Standard);
                }
            }

            return windowset;
        }

        /// <summary>The code's window set joins the group as a unit (a new group when its brand differs).</summary>
        public void ApplyQuickCode(QuickCode quickCode, ref AWindowGroup windowGroup, AWindowset windowset, out bool newWindowGroup)
        {
            RunLogicForWindowSetAdd(out newWindowGroup, ref windowGroup, windowset, EUnitType.WindowSet, null, quickCode.ID, null);
        }

        /// <summary>
        /// The favorite's line read back as a window group on the favorite's brand (with the
        /// messages of its update to the brand's PK); true when it can't be: no line or no brand.
        /// </summary>
        public bool ConvertMyFavoriteToWindowGroup(Favorite favorite, ref AWindowGroup windowGroup, ref string pkUpdateMessage, string token)
        {
            IAppDataAccess dataAccess;
            if (favorite.LineItemMaster == null || !AllDataAccess.All.TryGetValue(favorite.BrandID, out dataAccess))
            {
                return true;
            }

            var parameters = new ConvertLIMToWGParams { DataAccess = dataAccess, CheckPKUpdate = true };
            windowGroup = new Convertor(false, AppObject, false).ConvertLIMToWG(favorite.LineItemMaster, parameters);
            pkUpdateMessage = parameters.PKUpdateMessages;
            return windowGroup == null;
        }
    }
}
