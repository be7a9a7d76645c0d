using System;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Looks Setup's looks page (the editor's frmLooksSetup): the looks of a configuration with the configuration's
    /// ratios and base looks they take checked (the base looks numbered in their order), added and saved
    /// through the data access (SaveLooks with a new layout answer of the look's texts in the next answer
    /// order, UpdateLooks). Written from the form's calls. NeedToCheckedLookID names the look to
    /// select when the page is loaded (-1: the first).
    /// </summary>
    public class UCLooks : UCLookSetupBase
    {
        public int NeedToCheckedLookID { get; set; } = -1;

        public UCLooks(EditorAppObject AO) : base(AO, "look", "DisplayName", true) { }

        protected override int CheckedID => NeedToCheckedLookID;

        protected override IEnumerable<object> GetItems(RatioConfiguration configuration) => m_AO.DataAccess.GetAllLooks().Where(l => l.LookConfiguration == (int)configuration);

        protected override IEnumerable<object> GetLinkChoices(RatioConfiguration configuration) =>
            m_AO.DataAccess.GetAllRatios(configuration).Cast<object>().Concat(m_AO.DataAccess.GetAllBaseLooks(configuration));

        protected override bool IsLinked(object item, object choice)
        {
            int lookID = ((Looks)item).LookID;
            if (lookID == 0)
                return false;
            if (choice is Ratios ratio)
                return m_AO.DataAccess.GetLooksToRatiosByLookID(lookID).Any(link => link.RatioID == ratio.RatioID);
            return m_AO.DataAccess.GetLooksToBaseLooksByLookID(lookID).Any(link => link.BaseLookID == ((BaseLooks)choice).BaseLookID);
        }

        protected override object NewItem(RatioConfiguration configuration) => new Looks { DisplayName = "New Look", LookConfiguration = (int)configuration };

        protected override int IdOf(object item) => ((Looks)item).LookID;

        protected override void Save(object item, List<object> links)
        {
            var look = (Looks)item;
            var ratios = links.OfType<Ratios>().ToList();
            var baseLooks = links.OfType<BaseLooks>().Select((b, i) => new LooksToBaseLooks { BaseLookID = b.BaseLookID, BaseLookNumber = i + 1, Name = b.Name }).ToList();
            var answer = new LayoutAnswers
            {
                DisplayName = look.DisplayName, BackendName = look.BackendName, HelpImage = look.HelpImage, HelpDescription = look.HelpDescription,
                InfoLinkIconURL = look.InfoLinkIconURL, InfoLinkURL = look.InfoLinkURL, InfoLinkToolTipMessage = look.InfoLinkToolTipMessage
            };
            if (look.LookID == 0)
            {
                answer.AnswerID = Guid.NewGuid();
                answer.Visible = 1;
                answer.AnswerOrder = m_AO.DataAccess.GetMaxLayoutAnswersOrderUseOrder();
                m_AO.DataAccess.SaveLooks(look, ratios, baseLooks, answer);
            }
            else
                m_AO.DataAccess.UpdateLooks(look, ratios, baseLooks, answer);
        }

        // No caller listens to the looks' count.
        protected override void CountChanged() { }
    }
}
