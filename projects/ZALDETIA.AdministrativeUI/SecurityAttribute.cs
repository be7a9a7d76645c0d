namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// Written from its callers (in no part): one flag of a client's security XML as 032's client form reads and writes it
    /// (its element name and its value as a flag), as 239's editor keeps its own internal one.
    /// </summary>
    public class SecurityAttribute
    {
        public string Name { get; set; } = string.Empty;
        public bool Value { get; set; }
    }
}
