namespace WeltaRia
{
    public partial class Glass
    {
        /// <summary>The way a pattern's bars run, or the side they start from.</summary>
        public enum Direction
        {
            none,
            horizontal,
            vertical,
            Left,
            Right,
            LeftAndRight,
            LeftToRight,
            RightToLeft
        }

        /// <summary>The kind of gothic arch a pattern draws at the pane's head.</summary>
        public enum Gothic
        {
            Standard,
            Flat,
            Divided,
            Undivided,
            undividedbottom
        }
    }
}
