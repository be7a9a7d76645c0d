namespace ZALDETIA.User
{
    /// <summary>A user group and the rights it grants (security XML like clsUser's).</summary>
    public class Group
    {
        public string SecurityXML { get; set; }
    }
}
