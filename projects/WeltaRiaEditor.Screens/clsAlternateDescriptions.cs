namespace WeltaRiaEditor
{
    /// <summary>
    /// A client's alternate name for a product tree node or a window set (the editor's alternate
    /// descriptions screen: one row of TreeToClient; -1 stands for no tree node or no window set).
    /// </summary>
    public class clsAlternateDescriptions
    {
        public clsAlternateDescriptions() : this(-1, System.Guid.Empty, -1, -1, "", "") { }

        public clsAlternateDescriptions(int id, System.Guid clientID, int treeID, int wsID, string alternateNodeName, string alternateWSName)
        {
            ID = id;
            ClientID = clientID;
            TreeID = treeID;
            WSID = wsID;
            AlternateNodeName = alternateNodeName;
            AlternateWSName = alternateWSName;
        }

        public int ID { get; }
        public System.Guid ClientID { get; }
        public int TreeID { get; }
        public int WSID { get; }
        public string AlternateNodeName { get; }
        public string AlternateWSName { get; }

        /// <summary>A tree node's when it names one, else a window set's when it names one, else an error.</summary>
        public AlternateDescriptionType AlternateDescriptionType
        {
            get { return TreeID != -1 ? AlternateDescriptionType.TreeNode : WSID != -1 ? AlternateDescriptionType.WindowSet : AlternateDescriptionType.Error; }
        }
    }
}
