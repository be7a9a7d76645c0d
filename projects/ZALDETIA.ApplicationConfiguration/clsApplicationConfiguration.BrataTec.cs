using TormeVex;

namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The setting BrataTec's delayed release reads when it adds the user's note to a service order.</summary>
    public partial class clsApplicationConfiguration
    {
        /// <summary>The layout quote notes are written in (NoteStructure: v1 or v2).</summary>
        public NoteStructureVersion NoteStructure { get; private set; }
    }
}
