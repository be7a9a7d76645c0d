using System.Collections.Generic;

namespace TormeVex.NameValue
{
    /// <summary>Name-value pairs; the string indexer finds the first pair of that name, or null.</summary>
    public class clsNameValueList : List<clsNameValue>
    {
        public clsNameValue this[string name]
        {
            get { return Find(nv => nv.Name == name); }
        }
    }
}
