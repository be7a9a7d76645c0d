using System.Collections.Generic;
using System.Windows.Forms;

namespace ZALDETIA.EDMLDesigner.Controls.GenericDEC
{
    /// <summary>A group of entry fields; each field lists itself here when its parent group is set.</summary>
    public class EntryFieldGroupControl : UserControl
    {
        public List<EntryFieldControl> EntryFields { get; } = new List<EntryFieldControl>();
    }
}
