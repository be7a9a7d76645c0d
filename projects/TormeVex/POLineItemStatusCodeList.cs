using System.Collections.Generic;

namespace TormeVex
{
    public class POLineItemStatusCodeList : List<POLineItemStatusCode>
    {
        /// <summary>The status code of that name; null when none has it.</summary>
        public POLineItemStatusCode FindStatusCode(string Name)
        {
            return Find(code => code.Name == Name);
        }
    }
}
