/*
 * Holds one question answer: its backend and display names, string and float values, visibility,
 * order, help and info-link text and the product group it belongs to. AnswerList looks answers up
 * by BackendName or ID and flips Visible.
 */
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;
using System;

namespace WeltaRia
{
    [Serializable]
    public partial class Answer : TormeVex.ProductGroups.ProductGroupInterface, IInfoLinkEntity
    {
        public string BackendName { get; set; }
        public string DisplayName { get; set; }
        public string HelpImage { get; set; }
        public string StringValue { get; set; }
        /// <summary>
        /// Starts true, so a new answer shows until AnswerList's HideAllAnswers or SetVisible hides
        /// it.
        /// </summary>
        public bool Visible { get; set; } = true;
        public Guid ID { get; set; }
        public float FloatValue { get; set; }

        /// <summary>A copy of this answer that can be changed on its own.</summary>
        public object Clone()
        {
            // MemberwiseClone copies fields shallowly, so the copy shares the same
            // ActiveProductGroup object.
            return MemberwiseClone();
        }

        public override string ToString()
        {
            // Gives StringValue, not a name, so an answer whose StringValue is unset yields null.
            return StringValue;
        }

        public int Order { get; set; }

        public bool DefaultVisible { get; set; }

        public string HelpDescription { get; set; }

        public string InfoLinkURL { get; set; }

        public string InfoLinkIconURL { get; set; }

        public string InfoLinkToolTipMessage { get; set; }

        public string HoverText { get; set; }

        public TormeVex.ProductGroups.clsProductGroup ActiveProductGroup { get; set; }

        public FilteringTypes FilterType { get; set; }

        public string CustomReportValue { get; set; }

        public int LeadTime { get; set; }

        public bool HasHelp { get; set; }
    }
}
