namespace ZALDETIA.EDMLCore.Elements.Scene
{
    /// <summary>
    /// All Scene Types.
    /// </summary>
    public enum SceneTypes
    {
        /// <summary>
        /// NotSpecified is the default. GenericScene is the only concrete scene type.
        /// </summary>
        NotSpecified, 
        GenericScene
    };

}
