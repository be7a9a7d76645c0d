namespace WeltaRia
{
    public abstract partial class AVSAWrapping
    {
        // The PK library's wrapping hooks: a brand's wrapping class draws its wrapping into oPC and
        // checks its questions; the generic one has neither.
        public virtual void DrawMe()
        {
        }

        public virtual void ValidateWrappingQuestions()
        {
        }
    }
}
