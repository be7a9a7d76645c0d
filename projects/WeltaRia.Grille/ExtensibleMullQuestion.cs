/*
 * A question of an extensible mull option, adding integer question and mull option IDs and a flag.
 */
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>A question of an extensible mull option.</summary>
    public partial class ExtensibleMullQuestion : Question, TormeVex.ProductGroups.ProductGroupInterface
    {

        public bool CallQuestionChangeLogic { get; set; }

        public int IntQuestionID { get; set; }

        public int MullOptionID { get; set; }
    }
}
