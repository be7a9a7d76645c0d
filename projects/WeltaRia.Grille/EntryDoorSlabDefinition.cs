namespace WeltaRia
{
    /// <summary>
    /// An entry door panel slab: its call size answers, image and the question/answer pairs (slab
    /// and glass) it applies to. The editor keeps its own version (WeltaRiaEditor).
    /// </summary>
    public class EntryDoorSlabDefinition
    {
        public int ID { get; set; } = -1;
        public string Name { get; set; } = string.Empty;
        public Answer CallWidth { get; set; } = new Answer();
        public Answer CallHeight { get; set; } = new Answer();
        public string ImageFileName { get; set; } = string.Empty;
        public GenericQuestionToAnswerList QuestionsAnswers { get; set; } = new GenericQuestionToAnswerList();
        public GenericQuestionToAnswerList GlassQuestionsAnswers { get; set; } = new GenericQuestionToAnswerList();

        /// <summary>
        /// Deep copy. A null CallWidth, CallHeight or either list throws here.
        /// </summary>
        public EntryDoorSlabDefinition Clone()
        {
            return new EntryDoorSlabDefinition()
            {
                ID = this.ID,
                Name = this.Name,
                CallWidth = (Answer)this.CallWidth.Clone(),
                CallHeight = (Answer)this.CallHeight.Clone(),
                ImageFileName = this.ImageFileName,
                QuestionsAnswers = this.QuestionsAnswers.Clone(),
                GlassQuestionsAnswers = this.GlassQuestionsAnswers.Clone()
            };
        }
    }
}
