namespace WeltaRia.BusinessLogic
{
    /// <summary>Which screen of the configuration the session's questions belong to.</summary>
    public enum CurrentConfiguratorState
    {
        ProductSelectionForNewLine,
        ProductSelectionForChange,
        ProductSelectionForMulledUnit,
        NomenclatureSelection,
        SelectPart,
        DEC,
    }
}
