namespace TormeVex
{
    /// <summary>One item a combo box data source function returns.</summary>
    public class ComboBoxItemData
    {
    }
}
