namespace WeltaRia.Data
{
    /// <summary>An alternate description of a tree node.</summary>
    public class AlternateDescriptions
    {

        public int? TreeID { get; set; }

        public int WindowSetID { get; set; }

        public string AlternateNodeName { get; set; }

        public string AlternateWSName { get; set; }
    }
}
