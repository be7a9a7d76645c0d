namespace WeltaRiaEditor.PKScriptGenerator
{
    /// <summary>Which PK scripts a generation run writes (and the rule checks before it test).</summary>
    public class GenerateScriptOptions
    {
        public bool GenerateWindowGrilleQAFilters { get; set; }
        public bool GenerateWindowGrilleQADefaults { get; set; }
        public bool GeneratePKLibrary120Scripts { get; set; }
        public bool GenerateWrapQAFilters { get; set; }
        public bool GenerateAllPricing { get; set; }
        public bool GenerateAllBOM { get; set; }
        public bool GenerateAllDrawing { get; set; }
        public bool GenerateEDMLModels { get; set; }
        public bool GenerateLimitations { get; set; }
        /// <summary>Lines a generated rule routine may reach before the generator splits it into sub-routines (0: never split).</summary>
        public int TargetLinesPerGeneratedSubroutine { get; set; }
    }
}
