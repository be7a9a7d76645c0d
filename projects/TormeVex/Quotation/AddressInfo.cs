/*
 * Holds a name, postal address and contact numbers as thirteen strings, each starting empty rather
 * than null, so a new instance reports no address until a field is given text.
 */
namespace TormeVex.Quotation
{
    /// <summary>A quote's or client's postal address and contact numbers.</summary>
    public class AddressInfo
    {
        public string Name { get; set; } = string.Empty;
        public string Address1 { get; set; } = string.Empty;
        public string Address2 { get; set; } = string.Empty;
        public string Address3 { get; set; } = string.Empty;
        public string City { get; set; } = string.Empty;
        public string State { get; set; } = string.Empty;
        public string PostalCode { get; set; } = string.Empty;
        public string Country { get; set; } = string.Empty;
        public string County { get; set; } = string.Empty;
        public string Phone { get; set; } = string.Empty;
        public string MobilePhone { get; set; } = string.Empty;
        public string Fax { get; set; } = string.Empty;
        public string Email { get; set; } = string.Empty;

        /// <summary>True when any field holds text.</summary>
        public bool HasAddressInfo
        {
            get
            {
                // The array names all thirteen fields; a field added to the class must be added
                // here, or text in it will never make HasAddressInfo true.
                foreach (string value in new[] { Name, Address1, Address2, Address3, City, State, PostalCode,
                    Country, County, Phone, MobilePhone, Fax, Email })
                {
                    // IsNullOrEmpty counts whitespace as text: a Phone of one space makes the
                    // result true, while fields left empty or set to null do not.
                    if (!string.IsNullOrEmpty(value))
                        return true;
                }
                return false;
            }
        }
    }
}
