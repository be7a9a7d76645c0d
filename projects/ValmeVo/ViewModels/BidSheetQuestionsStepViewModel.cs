/*
 * Shows the questions step, which builds per-brand question groups for the bid sheet from the
 * version info's GlobalChanges XML. On load it reuses the bid sheet's stored QuestionCombinations
 * if any exist; otherwise it parses the XML, keeps only brands the bid sheet has selected, and
 * stores the result back on the bid sheet so later loads reuse it. Advancing is always allowed,
 * but finishing requires that the bid sheet's combination count not exceed its maximum.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using ValmeVoTypes;

namespace ValmeVo.ViewModels
{
    public class BidSheetQuestionsStepViewModel : ABidSheetStepViewModelBase
    {
        /// <summary>
        /// Set only when this load parsed the XML; remains null when the combinations were taken
        /// from the bid sheet.
        /// </summary>
        XDocument m_globalChangesXML;

        public override string DisplayName { get { return "Questions"; } }

        /// <summary>
        /// m_isActive stays false, so the jump command is disabled until IsActive is set, for
        /// instance through ReadyStatusChanged.
        /// </summary>
        public BidSheetQuestionsStepViewModel(BidSheet bidSheet)
        {
            m_bidSheet = bidSheet;
            m_oVersionInfo = bidSheet.VersionInfo;
            JumpToStepCommand = new RelayCommand(JumpToStep, CanJumpToStep);
        }

        public override bool IsValidToAdvance()
        {
            return true;
        }

        public override void LoadStep()
        {
            // A stored empty list counts as missing, so a parse that yields nothing is repeated on
            // every load.
            if (m_bidSheet.QuestionCombinations == null || m_bidSheet.QuestionCombinations.Count == 0)
            {
                // XDocument.Parse throws on a null or malformed string, and the exception leaves
                // this method.
                m_globalChangesXML = XDocument.Parse(m_oVersionInfo.GlobalChanges);
                var selectedBrands = m_bidSheet.GetSelectedBrands();
                // Group elements are found at any depth; int.Parse throws on a non-numeric
                // brandid, and a missing attribute or element in these queries throws
                // NullReferenceException.
                var parsedGlobalChanges = from brand in m_globalChangesXML.Descendants("Group")
                                          where selectedBrands.Contains(int.Parse(brand.Attribute("brandid").Value))
                                          select new GlobalChangeDataForBrand()
                                          {
                                              // A question is kept only if it has an Answer and
                                              // its Visible text is exactly "True"; the
                                              // answer-count test comes before the blank-name
                                              // filter, so a question whose only answer is "  " is
                                              // kept with an empty answer list, while one with
                                              // answers "" and "Yes" keeps just "Yes".
                                              Name = brand.Attribute("name").Value,
                                              ID = brand.Attribute("brandid").Value,
                                              QuestionGroups = (from quesGroup in brand.Descendants("Header")
                                                                select new GlobalChangeDataQuestionGroup(quesGroup.Element("Name").Value, (from ques in quesGroup.Descendants("Question")
                                                                                                                                           where ques.Descendants("Answer").Count() > 0
                                                                                                                                           && (ques.Element("Visible").Value == "True")
                                                                                                                                           select new GlobalChangeDataQuestion(ques.Element("Name").Value,
                                                                                                                                                                               (from ans in ques.Descendants("Answer")
                                                                                                                                                                                where ans.Element("Name").Value.Trim().Length > 0
                                                                                                                                                                                select new GlobalChangeDataAnswer()
                                                                                                                                                                                {
                                                                                                                                                                                    Name = ans.Element("Name").Value
                                                                                                                                                                                }).ToList())).ToList())).ToList()
                                          };

                // The query is deferred until ToList, so the parsing and any exceptions happen
                // here, and the same list instance goes to both the bid sheet and GlobalChanges.
                m_bidSheet.QuestionCombinations = GlobalChanges = parsedGlobalChanges.ToList();
            }
            else
            {
                GlobalChanges = m_bidSheet.QuestionCombinations;
            }
        }

        public override bool FinishStep()
        {
            // The comparison is inclusive: a combination count equal to the maximum still allows
            // finishing.
            return m_bidSheet.GetNumCombos() <= m_bidSheet.MaximumConfigurationsAllowed;
        }

        /// <summary>
        /// Setting this raises no PropertyChanged.
        /// </summary>
        public XDocument GlobalChangesXML
        {
            get { return m_globalChangesXML; }
            set { m_globalChangesXML = value; }
        }
        public List<GlobalChangeDataForBrand> GlobalChanges { get; set; }
    }
}
