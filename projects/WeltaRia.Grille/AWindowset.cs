using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>A windowset of a window group: its windows and the wrappings that cover it.</summary>
    public class AWindowset
    {
        public int WSID { get; set; }

        public List<AWindow> Windows { get; } = new List<AWindow>();

        public List<AVSAWrapping> ParentWrapping { get; } = new List<AVSAWrapping>();
    }
}
