/*
 * Declares one part of a partial class deriving from VSAPKLibrary.
 */
namespace WeltaRia.PKLibrary
{
    public partial class Pricing_MM_2020 : VSAPKLibrary
    {
        /// <summary>
        /// Implicitly runs the base parameterless constructor and adds no setup itself.
        /// </summary>
        public Pricing_MM_2020()
        {
        }
    }
}
