namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Three sales tax choices, numbered 0 to 2 as the trailing comments show.
    /// </summary>
    public enum SalesTaxTypes
    {
        NonTaxable,  //0
        Taxable,  //1
        Customer  //2
    }
}
