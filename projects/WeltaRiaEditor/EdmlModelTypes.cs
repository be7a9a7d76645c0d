namespace WeltaRiaEditor
{
    public enum EdmlModelTypes
    {
        // The first three are numbered as 025's ModelTypes, the numbers EDMLModels.Type holds.
        NotSpecified,
        SimpleModel,
        ComplexModel,
        BaseComponent,
        GenericType,
        // 026's simple model control checks a new model's name against the library's simple models.
        Model = SimpleModel,
        // 239's compression and 271's model loader name the two model types so.
        Complex = ComplexModel,
        Simple = SimpleModel
    }
}
