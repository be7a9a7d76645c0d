namespace ZALDETIA.AdministrativeUI
{
    /// <summary>Written from its callers: the client groupings' management, by what the client form names of it: what its edit form is opened for.</summary>
    public class CtrlClientGroupingManagement : System.Windows.Forms.UserControl
    {
        public enum FormActions
        {
            Edit,
        }
    }
}
