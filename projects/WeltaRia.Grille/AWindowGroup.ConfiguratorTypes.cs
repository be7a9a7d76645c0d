using WeltaRia.WebServicesCommon;

namespace WeltaRia
{
    public abstract partial class AWindowGroup
    {
        /// <summary>The group's text for saving (WeltaRia.Client's three-argument form): no hash, no stock unit hashing.</summary>
        public string GetSerialization(bool LookAtWrapUnitSeparately, bool RecalculateGrouping, int PKVersion)
        {
            return GetSerialization(LookAtWrapUnitSeparately, RecalculateGrouping, PKVersion, new PKSerializationParams());
        }

        /// <summary>The limitations with the user prompt rules (WeltaRia.Client's four-argument form): the model keeps all the rules' findings together.</summary>
        public LimitationList CalcAllLimitations(bool pkRules, bool decRules, bool forEdit, bool userPromptRules)
        {
            return CalcAllLimitations(pkRules, decRules, forEdit);
        }
    }
}
