using TormeVex;

namespace WeltaRia.BusinessLogic
{
    public partial class QuestionInformation
    {
        /// <summary>How the question is answered (a comment, a choice, a typed value...).</summary>
        public QuestionTypes QuestionType { get; set; }
        public bool IsLocked { get; set; }
        /// <summary>The wrapped window set the question belongs to, when it belongs to one.</summary>
        public int? WrappingIndex { get; set; }

        /// <summary>The stop its question stands at; a dimension or other question without one is not stopped.</summary>
        public StopTypeEnum StopType
        {
            get { return Question == null ? StopTypeEnum.None : Question.StopType; }
        }

        /// <summary>On the special order question: whether the unit is chosen as a special order.</summary>
        public bool? IsSpecialOrder { get; set; }

        /// <summary>On a product selection question: the product tree node it stands for.</summary>
        public WeltaRia.Data.TreeNode TreeNode { get; set; }
    }
}
