namespace ZALDETIA.PartsConfigurator.Data
{
    /// <summary>One tree node above a part: the node's ID and the database that holds it.</summary>
    public class ListTreeParent
    {
        public ListTreeParent(int treeID, int additionalDatabaseID)
        {
            TreeID = treeID;
            AdditionalDatabaseID = additionalDatabaseID;
        }

        public int TreeID { get; private set; }
        public int AdditionalDatabaseID { get; private set; }
    }
}
