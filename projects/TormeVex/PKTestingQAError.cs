namespace TormeVex
{
    /// <summary>One difference a PK test found between a line's QA snapshots.</summary>
    public partial class PKTestingQAError
    {
    }
}
