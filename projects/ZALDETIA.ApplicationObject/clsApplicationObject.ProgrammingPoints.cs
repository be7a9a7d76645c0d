namespace ZALDETIA.ApplicationObject
{
    public partial class clsApplicationObject
    {
        /// <summary>Whether the application is disabled: its actions that change quotes are not offered.</summary>
        public bool ApplicationDisabled { get; set; }
    }
}
