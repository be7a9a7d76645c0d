/*
 * One dimension answer with a Guid ID, display and backend names, a float value, an order, help
 * text and info-link fields.
 */
using TormeVex;
using System;

namespace WeltaRiaEditor
{
    public class DimensionAnswers
    {
        public Guid AnswerID { get; set; }
        public string DisplayName { get; set; }
        public float FloatValue { get; set; }
        public int AnswerOrder { get; set; }
        /// <summary>
        /// An int rather than a bool, and nothing here limits it to particular values.
        /// </summary>
        public int Visible { get; set; }
        public string BackendName { get; set; }
        public string HelpImage { get; set; }
        public string HelpDescription { get; set; }
        public string InfoLinkIconURL { get; set; }
        public string InfoLinkToolTipMessage { get; set; }
        public string InfoLinkURL { get; set; }
    }
}
