using System.Collections.Generic;
using System.Linq;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    public static partial class BusinessLogicNomenclature
    {
        /// <summary>
        /// A group on the nomenclature brand's data access holding the nomenclature product (a
        /// window set of that brand, by its ID); null, with ProductDoesNotSupportNomenclature, when
        /// the brand has no such product.
        /// </summary>
        public static AWindowGroup CreateNomenclatureWindowGroup(IAppDataAccess nomenclatureDataAccess, AWindowGroup windowGroup, AddFormBusinessLogic addFormLogic,
            int nomenclatureID, NomenclatureRoles role, out GlobalChangeResult? resultCode)
        {
            resultCode = null;
            AWindowGroup group = addFormLogic.GetNewWindowGroupFromExistingGroup(nomenclatureDataAccess, windowGroup);
            AWindowset windowset = (AWindowset)nomenclatureDataAccess.GetWindowSet(nomenclatureID, false);
            if (windowset == null)
            {
                resultCode = GlobalChangeResult.ProductDoesNotSupportNomenclature;
                return null;
            }
            windowset.ParentWindowGroup = group;
            group.WindowSets.Add(windowset);
            return group;
        }

        /// <summary>
        /// The products the nomenclature brand finds for the answers of the nomenclature group's
        /// window sets, under the nomenclature version in effect for its first window set; those
        /// of one brand when a brand is named (an ID above 0).
        /// </summary>
        public static NomenclatureSearchResultList GetNomenclatureSearchResults(MultiBrandDataAccess allDataAccess, AWindowGroup nomenclatureWindowGroup, int brandID,
            bool countOnly, NomenclatureRoles role)
        {
            var results = new NomenclatureSearchResultList();
            IAppDataAccess nomenclatureBrand = allDataAccess.NomenclatureBrand;
            if (nomenclatureBrand == null || nomenclatureWindowGroup.WindowSets.Count == 0)
            {
                return results;
            }
            NomenclatureVersion version = nomenclatureBrand.GetEffectiveNomenclatureVersion(nomenclatureWindowGroup.WindowSets[0].WSID);
            var criteria = new QAPairList();
            criteria.AddRange(AnsweredQuestions(nomenclatureWindowGroup).Select(q => new QAPair(q.QuestionID, q.CurrentAnswer.ID)));
            foreach (NomenclatureSearchResult result in nomenclatureBrand.RunNomenclatureSearch(nomenclatureBrand.GetNomenclatureVersionID(version), criteria) ?? new NomenclatureSearchResultList())
            {
                if (brandID <= 0 || result.BrandID == brandID)
                {
                    results.Add(result);
                }
            }
            return results;
        }

        /// <summary>A copy of each found brand's data access, for validating its results apart from the shared ones.</summary>
        public static void CloneDataAccessForNomenclatureSearch(NomenclatureSearchResultList results, Dictionary<int, IAppDataAccess> allDataAccess, Dictionary<int, IAppDataAccess> clonedDataAccess)
        {
            foreach (int brandID in results.Select(r => r.BrandID).Distinct())
            {
                IAppDataAccess dataAccess;
                if (!clonedDataAccess.ContainsKey(brandID) && allDataAccess.TryGetValue(brandID, out dataAccess))
                {
                    clonedDataAccess[brandID] = dataAccess.Clone(dataAccess.ParadigmPlusAppConfig);
                }
            }
        }

        /// <summary>The group's answered questions and the nomenclature version they were answered under, for a nomenclature PK test.</summary>
        public static NomenclaturePKTestResultData CreateNomenclaturePKTestData(MultiBrandDataAccess allDataAccess, ConfiguratorAppObject configAppObject, AWindowGroup windowGroup)
        {
            var data = new NomenclaturePKTestResultData();
            IAppDataAccess nomenclatureBrand = allDataAccess.NomenclatureBrand;
            string version = string.Empty;
            if (nomenclatureBrand != null && windowGroup.WindowSets.Count > 0)
            {
                version = nomenclatureBrand.GetNomenclatureVersionID(nomenclatureBrand.GetEffectiveNomenclatureVersion(windowGroup.WindowSets[0].WSID)).ToString();
            }
            foreach (Question question in AnsweredQuestions(windowGroup))
            {
                data.Questions.Add(question.BackendName);
                data.NomenclatureAnswers.Add(question.CurrentAnswer.BackendName);
                data.NomenclatureAnswerVersion.Add(version);
            }
            return data;
        }

        /// <summary>A group built from the line's nomenclature: nothing in the tree shows how one is built, so none (the caller records a failed autobuild).</summary>
        public static AWindowGroup PerformAutoBuild(clsLineItemMaster lineItemMaster, AWindowGroup windowGroup, MultiBrandDataAccess allDataAccess, bool screensRequired,
            NumericDisplayParameters numericDisplayParameters, bool specialOrderUnit, ConfiguratorAppObject configAppObject)
        {
            return null;
        }

        /// <summary>
        /// A found product checked against the nomenclature group: its window set, loaded on its brand's (cloned) data
        /// access, must offer, on each layout question of the name of an answered one of the group, the answer of that
        /// name; the matched pairs are its attributes. Null when the brand no longer holds the set or an answer is not
        /// offered. The state argument, null at its call, is not read; no rules or dimensions are checked.
        /// </summary>
        public static AWindowset ValidateNomenclatureSearchResult(NomenclatureSearchResult result, AWindowGroup nomenclatureWindowGroup, IAppDataAccess dataAccess,
            ConfiguratorAppObject configAppObject, System.ComponentModel.BackgroundWorker worker, object state, GetNomenclatureSearchSettingsParams searchSettings,
            out QAPairList attributes, out DimensionList dimensions, out LimitationList rulePassed, out bool foundDimensions, out UnitQAPairList questionsOnDifferentAssemblies)
        {
            attributes = new QAPairList();
            dimensions = null;
            rulePassed = new LimitationList();
            foundDimensions = false;
            questionsOnDifferentAssemblies = new UnitQAPairList();
            var windowset = dataAccess?.GetWindowSet(result.WindowSetID, false) as AWindowset;
            if (windowset == null)
            {
                return null;
            }
            foreach (Question answered in AnsweredQuestions(nomenclatureWindowGroup))
            {
                Question question = windowset.LayoutQuestions.FirstOrDefault(q => q.BackendName == answered.BackendName);
                if (question == null)
                {
                    continue;
                }
                Answer answer = question.Answers.Cast<Answer>().FirstOrDefault(a => a.BackendName == answered.CurrentAnswer.BackendName);
                if (answer == null)
                {
                    return null;
                }
                attributes.Add(new QAPair(question.QuestionID, answer.ID));
            }
            dimensions = windowset.Dimensions;
            foundDimensions = dimensions != null && dimensions.Count > 0;
            return windowset;
        }

        private static IEnumerable<Question> AnsweredQuestions(AWindowGroup windowGroup)
        {
            foreach (AWindowset windowset in windowGroup.WindowSets)
            {
                foreach (Question question in windowset.LayoutQuestions.Where(q => q.CurrentAnswer != null))
                    yield return question;
                foreach (AWindow window in windowset.Windows)
                    foreach (QuestionGroup group in window.QuestionGroups)
                        foreach (Question question in group.Questions.Where(q => q.CurrentAnswer != null))
                            yield return question;
            }
        }
    }
}
