using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Preferences;
using TormeVex.Quotation;
using WeltaRia;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.GlobalChanges
{
    /// <summary>After a line's edit, offers its changed answers to the quote's other lines of the same brand and configurator.</summary>
    public partial class GCNewWorkFlow
    {
        private clsQuotation m_oQuote;

        public void Initialize(clsQuotation quote, AProgrammingPoints programmingPoints, clsApplicationObject appObject)
        {
            m_oQuote = quote;
        }

        /// <summary>The quote's other active lines of the line's brand and configurator.</summary>
        public List<clsLineItemMaster> GetCandidates(clsLineItemMaster line)
        {
            return m_oQuote.LineItemMasters.FindAll(other => other.LineItemMasterID != line.LineItemMasterID && other.BrandID == line.BrandID
                && other.ConfiguratorID == line.ConfiguratorID && !other.IsLocked && !other.AllLinesCanceledOrDeleted());
        }

        public bool HasCandidatesForGlobalChangeOnEdit(clsLineItemMaster line)
        {
            return GetCandidates(line).Count > 0;
        }

        /// <summary>
        /// Asks whether the suggested answers go to the candidate lines; those the user agrees to take them as their preferences
        /// (the configurator applies them when it next opens the line).
        /// </summary>
        public void GlobalChangesAfterEditWorkflowForNonAssessment(clsLineItemMaster line, List<UserConfigurationChange> changes, Form owner, out List<clsLineItemMaster> changedLines,
            float customerDiscount, bool keepPrices, bool keepCustomerPrices = false)
        {
            changedLines = new List<clsLineItemMaster>();
            List<clsLineItemMaster> candidates = GetCandidates(line);
            if (!changes.Any() || candidates.Count == 0)
                return;
            if (MessageBox.Show(owner, string.Format("Apply the changes to {0} other lines?", candidates.Count), "Global Changes", MessageBoxButtons.YesNo) != DialogResult.Yes)
                return;
            if (m_oQuote.ConfiguratorPreferences == null)
                m_oQuote.ConfiguratorPreferences = new clsPreferencesList();
            foreach (clsPreferences change in changes.Select(c => c.ToPreference()))
            {
                m_oQuote.ConfiguratorPreferences.RemoveAll(old => old.BrandID == change.BrandID && old.Name == change.Name);
                m_oQuote.ConfiguratorPreferences.Add(change);
            }
            changedLines.AddRange(candidates);
        }
    }
}
