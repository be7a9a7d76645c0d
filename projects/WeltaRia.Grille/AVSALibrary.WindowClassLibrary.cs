using System.Xml;
using WeltaRia.WebServicesCommon;

namespace WeltaRia
{
    /// <summary>
    /// The hooks a PK library overrides around the window classes' mulling and serialization
    /// (WeltaRia.WindowClassLibrary calls them): the model itself changes and writes nothing more in them; a window's
    /// PK serialization is the brand's window set set-up's (PK 205).
    /// </summary>
    public abstract partial class AVSALibrary
    {
        public virtual void BeforeChangeMullWidth(Mull OldMull, Mull NewMull, AWindowGroup SourceWindowGroup, AWindowset SourceWindowSet)
        {
        }

        public virtual void BeforeChangeMullType(Mull OldMull, Mull NewMull, AWindowGroup SourceWindowGroup, AWindowset SourceWindowSet)
        {
        }

        public virtual string GetMullPKSerialization(Mull mull, XmlWriter XmlWriter, bool ForStandard, bool ForHashCode, PKSerializationParams SerParams)
        {
            return string.Empty;
        }

        public virtual string GetWindowPKSerialization(AWindow window, XmlWriter XmlWriter, bool ForStandard, bool ForHashCode, PKSerializationParams SerParams)
        {
            return RunWindowsetInitialSetup("GetWindowPKSerialization", window, XmlWriter, ForStandard, ForHashCode) as string ?? string.Empty;
        }

        public virtual string GetWindowsetPKSerialization(AWindowset windowset, XmlWriter XmlWriter, bool ForStandard, bool ForHashCode, PKSerializationParams SerParams)
        {
            return string.Empty;
        }

        public virtual string GetWindowGroupPKSerialization(AWindowGroup windowgroup, XmlWriter XmlWriter, bool ForStandard, bool ForHashCode, PKSerializationParams SerParams)
        {
            return string.Empty;
        }
    }
}
