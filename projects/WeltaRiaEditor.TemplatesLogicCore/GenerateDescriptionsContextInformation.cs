using System.Collections.Generic;
using System.Linq;
using TormeVex.NameValue;
using WeltaRiaEditor.Data;

namespace WeltaRiaEditor.TemplatesLogicCore
{
    /// <summary>
    /// What a rule's description reads from the PK database (CoreRoutines.GenerateRuleDescription):
    /// the grille names, template names and NFRC configuration, each read once through the data
    /// access and kept for the next rule.
    /// </summary>
    public class GenerateDescriptionsContextInformation
    {
        private NameIDList _grilleAppNames;
        private NameIDList _grillePatternNames;
        private readonly Dictionary<TemplateTypes, TemplateList> _templates = new Dictionary<TemplateTypes, TemplateList>();
        private NFRCConfiguration _nfrcConfiguration;
        private bool? _usesDynamicNFRCRatingsTable;

        public GenerateDescriptionsContextInformation(IEditorDataAccess dataAccess)
        {
            DataAccess = dataAccess;
        }

        public IEditorDataAccess DataAccess { get; private set; }

        public NameIDList GetGrilleAppNames()
        {
            return _grilleAppNames ?? (_grilleAppNames = DataAccess.GetGrilleAppNames());
        }

        public NameIDList GetGrillePatternNames()
        {
            return _grillePatternNames ?? (_grillePatternNames = DataAccess.GetGrillePatternNames());
        }

        /// <summary>The display name of the template of this type and ID (inactive ones too); empty when there is none.</summary>
        public string GetTemplateDisplayName(int id, TemplateTypes type)
        {
            TemplateList templates;
            if (!_templates.TryGetValue(type, out templates))
            {
                templates = DataAccess.GetTemplatesByType(type, false);
                _templates[type] = templates;
            }

            Template template = templates.FirstOrDefault(t => t.ID == id);
            return template != null ? template.DisplayName : string.Empty;
        }

        public NFRCConfiguration NFRCConfiguration
        {
            get { return _nfrcConfiguration ?? (_nfrcConfiguration = DataAccess.GetNFRCConfiguration()); }
        }

        public bool UsesDynamicNFRCRatingsTable
        {
            get
            {
                if (_usesDynamicNFRCRatingsTable == null)
                {
                    bool versionSupportsDynamicRatings;
                    _usesDynamicNFRCRatingsTable = DataAccess.UseDynamicNFRCRatings(out versionSupportsDynamicRatings);
                }
                return _usesDynamicNFRCRatingsTable.Value;
            }
        }
    }
}
