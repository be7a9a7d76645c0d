using System.Collections.Generic;
using WeltaRia.Data;

namespace WeltaRia
{
    /// <summary>A custom function of a brand's PK library that the configurator runs by name (AVSALibrary.RunCustomPKFunction).</summary>
    public class RunCustomPKFunctionParams
    {
        public int LibraryID { get; set; }
        public string FunctionName { get; set; }
        public object[] Parameters { get; set; }
    }

    /// <summary>
    /// The window sets of a group mapped to another brand's (AVSALibrary.CalculateTransformationMapping): the
    /// library may change the mappings, or clear DoTransformation to keep the group as it is.
    /// </summary>
    public class CalculateTransformationMappingArguments
    {
        public Dictionary<AWindowset, TransformationMapping> WindowsetMapping { get; set; }
        public AWindowGroup SourceWindowGroup { get; set; }
        public TormeVex.Brands.BrandList Brands { get; set; }
        public bool DoTransformation { get; set; }
    }
}
