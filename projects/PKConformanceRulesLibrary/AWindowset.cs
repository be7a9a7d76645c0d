using System.Collections.Generic;

namespace WeltaRia
{
    public class AWindowset
    {
        public List<AWindow> Windows { get; } = new List<AWindow>();
    }
}
