namespace WeltaRiaEditor
{
    public enum EdmlModelTypes
    {
        // The first three are numbered as the EDML core's ModelTypes, the numbers EDMLModels.Type holds.
        // The EDML designer's simple model control checks a new model's name against the library's simple
        // models (Model); the editor's compression and the script generator's model loader name the two model types
        // Simple and Complex. Declared in this order, Mono prints 1 and 2 as SimpleModel and
        // ComplexModel.
        NotSpecified,
        Model = 1,
        Simple = 1,
        SimpleModel = 1,
        Complex = 2,
        ComplexModel = 2,
        BaseComponent,
        GenericType
    }
}
