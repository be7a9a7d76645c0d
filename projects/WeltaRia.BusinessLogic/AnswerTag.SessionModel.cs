namespace WeltaRia.BusinessLogic
{
    public partial class AnswerTag
    {
        /// <summary>The answer the tag offers; null for a tag that offers none.</summary>
        public Answer Answer
        {
            get { return _answer; }
        }

        /// <summary>The product tree node the answer stands for, when it is one.</summary>
        public WeltaRia.Data.TreeNode TreeNode { get; set; }
        /// <summary>What the product tree image the answer stands for is, when it is one.</summary>
        public ProductTreeImageType? ProductTreeImageKind { get; set; }
        /// <summary>The product tree image itself (a window set's images or a quick code in the tree).</summary>
        public object ProductTreeImage { get; set; }
        /// <summary>The number the answer stands for, such as a favorite's ID.</summary>
        public int? IntID { get; set; }
    }
}
