namespace WeltaRia
{
    /// <summary>How the stained glass is made into a glass unit.</summary>
    public enum SGUnitType
    {
        Insulated,
        Laminated
    }
}
