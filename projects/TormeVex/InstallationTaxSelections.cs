namespace TormeVex
{
    public class InstallationTaxSelections
    {
    }
}
