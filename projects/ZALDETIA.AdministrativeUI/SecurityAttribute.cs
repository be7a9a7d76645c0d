namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// Written from its callers: one flag of a client's security XML as the client form reads and writes it
    /// (its element name and its value as a flag), as WeltaRiaEditor keeps its own internal one.
    /// </summary>
    public class SecurityAttribute
    {
        public string Name { get; set; } = string.Empty;
        public bool Value { get; set; }
    }
}
