/*
 * Holds one option of a line item as plain read/write properties, so StandardQuote's XmlSerializer
 * can write and read it along with the rest of the quote. A datum is filled either property by
 * property or all at once through the full constructor.
 */
namespace ZALDETIA.DealerIntegration.Framework
{
    /// <summary>One option of a line item: the question and answer at a place in the unit, with their backend names.</summary>
    public class LineItemOptionsDatum
    {
        public int WindowSetNumber { get; set; }
        public int WindowNumber { get; set; }
        public int GlassNumber { get; set; }
        public string Question { get; set; }
        public string Answer { get; set; }
        public int GrilleBarNumber { get; set; }
        public int MullNumber { get; set; }
        public int SubUnitNumber { get; set; }
        /// <summary>
        /// Nullable, so a datum can leave visibility unset as well as true or false.
        /// </summary>
        public bool? Visible { get; set; }
        public string QuestionBackendName { get; set; }
        public string AnswerBackendName { get; set; }

        /// <summary>For the serializer.</summary>
        public LineItemOptionsDatum()
        {
        }

        /// <summary>
        /// The parameters take the property names, so each assignment below needs "this." to reach
        /// the property and not the parameter. The arguments follow the order of the properties
        /// above.
        /// </summary>
        public LineItemOptionsDatum(int WindowSetNumber, int WindowNumber, int GlassNumber, string Question, string Answer, int GrilleBarNumber,
            int MullNumber, int SubUnitNumber, bool? Visible, string QuestionBackendName, string AnswerBackendName)
        {
            this.WindowSetNumber = WindowSetNumber;
            this.WindowNumber = WindowNumber;
            this.GlassNumber = GlassNumber;
            this.Question = Question;
            this.Answer = Answer;
            this.GrilleBarNumber = GrilleBarNumber;
            this.MullNumber = MullNumber;
            this.SubUnitNumber = SubUnitNumber;
            this.Visible = Visible;
            this.QuestionBackendName = QuestionBackendName;
            this.AnswerBackendName = AnswerBackendName;
        }
    }
}
