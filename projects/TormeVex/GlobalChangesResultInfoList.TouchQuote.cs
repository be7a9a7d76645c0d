using System.Collections;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The results read one by one (the PK test harness's assessments list the lines a change was tried on).</summary>
    public partial class GlobalChangesResultInfoList : IEnumerable<GlobalChangesResultInfo>
    {
        /// <summary>Adds a result (as its XML is read back).</summary>
        public void Add(GlobalChangesResultInfo result)
        {
            Items.Add(result);
        }

        public IEnumerator<GlobalChangesResultInfo> GetEnumerator()
        {
            return Items.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
