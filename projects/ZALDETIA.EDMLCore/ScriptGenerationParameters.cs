namespace WeltaRia
{
    /// <summary>The PK version's script generation choices that the EDML models and the rule checks (WeltaRiaEditor.TemplatesLogicCore) read.</summary>
    public class ScriptGenerationParameters
    {
        /// <summary>For the standard PK version the data access reports (the PK script generator, RunUnitTestTemplate): the version-gated choices stay off.</summary>
        public ScriptGenerationParameters(string standardPKVersion)
        {
            StandardPKVersion = string.IsNullOrEmpty(standardPKVersion) ? null : ZALDETIA.Versioning.ApplicationVersioning.CreateVersionFromText(standardPKVersion);
        }

        public bool ValidVersionForEDMLScriptReduction { get; set; }
        public bool ValidVersionForEDMLScriptReductionV2 { get; set; }
        public bool ValidVersionForModelGetChildModelsFunction { get; set; }
        public bool ValidVersionForStepsRules { get; set; }
        public bool ValidVersionForLimitationsRules { get; set; }
        public bool ValidVersionForAnswerDisplayPropertyOverrides { get; set; }
        public System.Version StandardPKVersion { get; set; }
    }
}
