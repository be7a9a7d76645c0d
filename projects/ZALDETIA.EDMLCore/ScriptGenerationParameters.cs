namespace WeltaRia
{
    /// <summary>The PK version's script generation choices that the EDML models read.</summary>
    public class ScriptGenerationParameters
    {
        public bool ValidVersionForEDMLScriptReduction { get; set; }
        public bool ValidVersionForEDMLScriptReductionV2 { get; set; }
        public bool ValidVersionForModelGetChildModelsFunction { get; set; }
    }
}
