namespace WeltaRia
{
    public partial class DimensionList
    {
        /// <summary>The dimensions as the record list the configurator casts them to (a copy: it only reads it).</summary>
        public static explicit operator TormeVex.ZALDETIAArrayList3(DimensionList list)
        {
            if (list == null)
                return null;
            var copy = new TormeVex.ZALDETIAArrayList3();
            copy.AddRange(list);
            return copy;
        }
    }
}
