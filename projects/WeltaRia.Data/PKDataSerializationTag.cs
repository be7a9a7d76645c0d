using TormeVex;

namespace WeltaRia.Data
{
    /// <summary>
    /// The tag the PK compile (ZALDETIA.CreateNewPK) writes a PK object's injected data with: the brand's translator, or
    /// null when the compile includes no translations.
    /// </summary>
    public class PKDataSerializationTag : IWTSBinarySerializationTag
    {
        public PKDataSerializationTag(Translator translator)
        {
            Translator = translator;
        }

        public Translator Translator { get; private set; }
    }
}
