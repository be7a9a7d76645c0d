namespace TormeVex.Preferences
{
    public partial class clsPreferencesList
    {
        /// <summary>A copy of the list: its own preference objects when deep, else the same ones.</summary>
        public clsPreferencesList CloneMe(bool deep)
        {
            clsPreferencesList copy = new clsPreferencesList();
            if (deep)
                copy.LoadSerialization(GetSerialization());
            else
                copy.AddRange(this);
            return copy;
        }
    }
}
