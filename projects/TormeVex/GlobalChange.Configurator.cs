namespace TormeVex
{
    public partial class GlobalChange
    {
        /// <summary>Whether the change picks another product (a product selection question) rather than answering one.</summary>
        public bool IsProductSelection { get; set; }
        /// <summary>Set once the change was tried on the line.</summary>
        public bool TriedToApplyGlobalChange { get; set; }
    }
}
