/*
 * Holds a stained-glass caming's part data; its heartline and width in inches are strings, like
 * its names and material.
 */
namespace WeltaRia
{
    /// <summary>A stained-glass caming.</summary>
    public class Caming
    {

        public string Description { get; set; }

        public string HeartlineInch { get; set; }

        public string Material { get; set; }

        public string PartName { get; set; }

        public string PartNumber { get; set; }

        public string WidthInch { get; set; }
    }
}
