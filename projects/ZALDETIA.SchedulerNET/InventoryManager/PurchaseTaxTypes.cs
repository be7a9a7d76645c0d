namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Three purchase tax choices, numbered 0 to 2 as the trailing comments show.
    /// </summary>
    public enum PurchaseTaxTypes
    {
        NonTaxable,  //0
        Taxable,  //1
        Vendor  //2
    }
}
