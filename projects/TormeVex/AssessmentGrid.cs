namespace TormeVex
{
    public class AssessmentGrid
    {
    }
}
