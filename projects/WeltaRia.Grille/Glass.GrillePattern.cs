namespace WeltaRia
{
    public partial class Glass
    {
        /// <summary>The way a grille pattern's bars run or a shape leans, as the patterns pass it.</summary>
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

        /// <summary>The gothic head a pattern divides: standard, flat, divided or undivided.</summary>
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
