namespace WeltaRiaEditor
{
    public enum EdmlModelTypes
    {
        BaseComponent,
        Complex,
        ComplexModel,
        GenericType,
        Model,
        NotSpecified,
        Simple,
        SimpleModel
    }
}
