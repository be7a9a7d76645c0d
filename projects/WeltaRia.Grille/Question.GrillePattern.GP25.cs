namespace WeltaRia
{
    public partial class Question
    {
        public Question()
        {
        }

        /// <summary>A question named and typed by its caller (WeltaRia.GrillePattern's GP25 builds its pane questions so, WeltaRia.PKLibrary its pricing-only ones):
        /// a pattern's questions redraw and preview the drawing, a pricing-only one does neither.</summary>
        public Question(string Name, QuestionTypes QuestionType, bool Visible, bool CausesRedraw, bool AllowDrawingPreview)
        {
            BackendName = Name;
            DisplayName = Name;
            this.QuestionType = QuestionType;
            this.Visible = Visible;
            this.CausesRedraw = CausesRedraw;
            this.AllowDrawingPreview = AllowDrawingPreview;
        }
    }
}
