/*
 * One layout answer with the same kinds of fields as a dimension answer, plus a StringValue and
 * two IncludeIn flags.
 */
using TormeVex;
using System;

namespace WeltaRiaEditor
{
    public class LayoutAnswers
    {
        public Guid AnswerID { get; set; }
        /// <summary>
        /// Visible is an int while IncludeInGC and IncludeInPref are bools; nothing here restricts
        /// its values.
        /// </summary>
        public int Visible { get; set; }
        public string DisplayName { get; set; }
        public string StringValue { get; set; }
        public float FloatValue { get; set; }
        public int AnswerOrder { get; set; }
        public string BackendName { get; set; }
        public string HelpImage { get; set; }
        public string HelpDescription { get; set; }
        public bool IncludeInGC { get; set; }
        public bool IncludeInPref { get; set; }
        public string InfoLinkIconURL { get; set; }
        public string InfoLinkURL { get; set; }
        public string InfoLinkToolTipMessage { get; set; }
    }
}
