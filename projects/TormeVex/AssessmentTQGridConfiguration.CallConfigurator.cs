namespace TormeVex
{
    /// <summary>How a brand's assessment grid is laid out.</summary>
    public partial class AssessmentTQGridConfiguration
    {
    }
}
