namespace TormeVex.Features
{
    /// <summary>Helpers for the BOM variance checks that compare bills of materials (the PK testing).</summary>
    public static class BOMVarianceExceptionHelpers
    {
        /// <summary>
        /// Hands an assembly's level and line item and window positions on to each of its child
        /// assemblies, so that every assembly of a loaded bill says where it stands.
        /// </summary>
        public static void SetMultilevelBomAssemblyProperties(MultilevelBom bom)
        {
            foreach (object item in bom)
            {
                MultilevelBom child = item as MultilevelBom;
                if (child != null)
                {
                    child.BomLevel = bom.BomLevel;
                    child.MullWindowGroupIndex = bom.MullWindowGroupIndex;
                    child.WindowIndex = bom.WindowIndex;
                    SetMultilevelBomAssemblyProperties(child);
                }
            }
        }
    }
}
