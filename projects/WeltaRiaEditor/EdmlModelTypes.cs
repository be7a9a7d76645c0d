namespace WeltaRiaEditor
{
    public enum EdmlModelTypes
    {
        // The first three are numbered as 025's ModelTypes, the numbers EDMLModels.Type holds.
        NotSpecified,
        SimpleModel,
        ComplexModel,
        BaseComponent,
        Complex,
        GenericType,
        Model,
        Simple
    }
}
