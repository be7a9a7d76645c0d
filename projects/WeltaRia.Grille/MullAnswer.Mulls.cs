namespace WeltaRia
{
    public partial class MullAnswer
    {
        /// <summary>Whether two mulls' answers are the same choice: the same mull type and backend name.</summary>
        public static bool SameTypeAndName(MullAnswer First, MullAnswer Second)
        {
            return First.mullType == Second.mullType && First.BackendName == Second.BackendName;
        }
    }
}
