using System;
using System.Collections.Generic;
using System.Windows.Forms;

using WeltaRia;
using WeltaRia.BusinessLogic;
using WeltaRia.BusinessLogic.Participants;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Rule action that limits a configuration at a given level and shows a message, with optional
    /// translations keyed by int.
    /// </summary>
    public class LimitationRuleAction : ActionInformation
    {

        /// <summary>
        /// Current level of limitation rule
        /// </summary>
        public LimitationLevels LimitationLevel;

        /// <summary>
        /// Message to display during QuoteRequestEntry.
        /// </summary>
        public string DisplayMessage;

        /// <summary>
        /// Whether the limitation is shown in the limitation preview
        /// </summary>
        public bool DisplayInLimitationPreview { get; set; }

        /// <summary>
        /// Translated limitation messages
        /// </summary>
        public Dictionary<int, string> oLimitationMessageTranslations = new Dictionary<int, string>();

        /// <summary>
        /// FieldName (Not used) (UFID)
        /// </summary>
        public int LimitationRuleActionID;

        #region Constructor
        /// <summary>
        /// Default Constructor
        /// </summary>
        public LimitationRuleAction()
            : base()
        {
            // New limitations show in the limitation preview unless this is cleared.
            DisplayInLimitationPreview = true;
        }
        #endregion

        /// <summary>
        /// The source must be a LimitationRuleAction, since the cast result is used without a null
        /// check. The translation dictionary and LimitationRuleActionID are not copied.
        /// </summary>
        public override void Copy(ActionInformation SourceObject)
        {
            base.Copy(SourceObject);

            LimitationRuleAction Object = SourceObject as LimitationRuleAction;

            this.LimitationLevel = Object.LimitationLevel;
            this.DisplayMessage = Object.DisplayMessage;
            this.DisplayInLimitationPreview = Object.DisplayInLimitationPreview;
        }

        /// <summary>
        /// Identical to Copy; the translations are not copied here either.
        /// </summary>
        public override void DeepCopy(ActionInformation SourceObject)
        {
            base.DeepCopy(SourceObject);
            LimitationRuleAction Object = SourceObject as LimitationRuleAction;

            this.LimitationLevel = Object.LimitationLevel;
            this.DisplayMessage = Object.DisplayMessage;
            this.DisplayInLimitationPreview = Object.DisplayInLimitationPreview;
        }
    }
}
