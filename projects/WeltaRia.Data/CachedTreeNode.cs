namespace WeltaRia.Data
{
    /// <summary>A product tree row as read from the tree table, before nodes are built from it.</summary>
    public class CachedTreeNode
    {
        public int TreeID { get; set; }
        public int ParentID { get; set; }
        public string Tag { get; set; }
        public int TokenNodeID { get; set; }
        public string RawName { get; set; }
        public string TranslatedName { get; set; }
        public byte[] Icon { get; set; }
        public int TreeOrder { get; set; }
        public string ShortInfo { get; set; }
        public string LongInfo { get; set; }
        public string ImageLocation { get; set; }
        public string QuestionName { get; set; }
        public InfoLink QuestionInfoLink { get; } = new InfoLink();
        public InfoLink AnswerInfoLink { get; } = new InfoLink();
    }
}
