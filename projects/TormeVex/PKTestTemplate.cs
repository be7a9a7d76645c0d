/*
 * Holds the settings of one PK automation template: its name, run-as user, email sender, subject,
 * recipients and report, brand, active flag, and the database conformance rules it checks.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PKTestTemplate
    {
        public PKTestTemplate()
        {
        }

        public PKTestTemplate(PKAutomationTemplateTypeEnum type)
        {
            Type = type;
        }

        /// <summary>
        /// Starts as an empty rule list, so rules can be added without a null check first.
        /// </summary>
        public TormeVex.PKConformanceRules.PKConformanceRuleList DatabaseConformanceRules { get; set; } = new TormeVex.PKConformanceRules.PKConformanceRuleList();

        public int ID { get; set; }
        public string Name { get; set; }
        public Guid RunAsUser { get; set; }
        public string EmailFromAddress { get; set; }
        public string EmailSubject { get; set; }
        public string EmailToAddress { get; set; }
        public PKAutomationTemplateTypeEnum Type { get; set; }
        public bool Active { get; set; }
        public ActiveReport EmailReport { get; set; }
        public int BrandID { get; set; }

    }
}
