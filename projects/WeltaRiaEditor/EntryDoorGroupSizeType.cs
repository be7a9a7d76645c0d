/*
 * Defines a fixed set of entry door group size kinds on top of AEnumeration, each with an integer
 * ID and a localized display name. Both instances pass null as the backend name, and the static
 * constructor then calls SetNamesToMatchFieldNames for this type.
 */
using TormeVex;
using WeltaRiaEditor.PKToolsBusinessLogic;

namespace WeltaRiaEditor
{
    public class EntryDoorGroupSizeType : AEnumeration
    {
        public EntryDoorGroupSizeType(int id, string backendName, string displayName)
            : base(id, backendName)
        {
            this.DisplayName = displayName ?? backendName;
        }

        public string DisplayName { get; private set; }

        public static readonly EntryDoorGroupSizeType CallSize = new EntryDoorGroupSizeType(1, null, Strings.EntryDoorGroupSizeTypeCallSize);
        public static readonly EntryDoorGroupSizeType NominalSize = new EntryDoorGroupSizeType(2, null, Strings.EntryDoorGroupSizeTypeNominalSize);

        static EntryDoorGroupSizeType()
        {
            SetNamesToMatchFieldNames<EntryDoorGroupSizeType>();
        }
    }
}
