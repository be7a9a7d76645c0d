namespace WeltaRia
{
    /// <summary>The unit type a stained glass unit takes when it chooses a new shape (OnChooseNewShapeForSG).</summary>
    public enum SGUnitTypeOption
    {
    }
}
