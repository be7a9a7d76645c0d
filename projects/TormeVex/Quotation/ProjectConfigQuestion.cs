namespace TormeVex.Quotation
{
    public class ProjectConfigQuestion
    {
    }
}
