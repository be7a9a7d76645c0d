namespace WeltaRia
{
    /// <summary>
    /// A window group as its text stands at one moment, from which a copy of the group is loaded (to
    /// price or preview answers on a copy while the user goes on configuring).
    /// </summary>
    public class WindowGroupCloneSnapshot
    {
        public WindowGroupCloneSnapshot(string serialization, int brandID)
        {
            Serialization = serialization;
            BrandID = brandID;
        }

        public string Serialization { get; private set; }
        public int BrandID { get; private set; }
    }
}
