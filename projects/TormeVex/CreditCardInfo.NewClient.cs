namespace TormeVex
{
    /// <summary>
    /// Written from its callers (no project holds it): the card a client pays by, as the administrative UI's client form keeps it, fills it from and
    /// saves it to the client's record and hands it to its card entry dialog. A value, so a client without a card has an
    /// empty one.
    /// </summary>
    public struct CreditCardInfo
    {
        public string CardNumber { get; set; }
        public string ExpirationDate { get; set; }
        public CreditCardTypes CardType { get; set; }
        public string NameOnCard { get; set; }
        public string StreetAddress { get; set; }
        public string ZipCode { get; set; }
    }
}
