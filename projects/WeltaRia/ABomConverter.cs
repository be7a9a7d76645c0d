/*
 * Declares an abstract part-number lookup that also holds a mulled window group.
 */
namespace WeltaRia
{
    public abstract class ABomConverter
    {
        public abstract AMullWindowGroup MulledGroup
        {
            get;
            set;
        }

        public abstract bool CheckForPartNum(string PartNumber);
    }
}
