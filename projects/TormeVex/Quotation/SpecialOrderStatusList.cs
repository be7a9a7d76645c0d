using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The special order statuses the server defines.</summary>
    public class SpecialOrderStatusList : List<SpecialOrderStatusDynamic>
    {
        /// <summary>The ID of the final status; -1 when none is final.</summary>
        public int FinalStatusID
        {
            get { SpecialOrderStatusDynamic status = Find(s => s.IsFinal); return status == null ? -1 : status.ID; }
        }

        /// <summary>The ID of the status of that name; -1 when none has it.</summary>
        public int FindSpecialOrderID(string name)
        {
            SpecialOrderStatusDynamic status = Find(s => s.Name == name);
            return status == null ? -1 : status.ID;
        }

        /// <summary>The ID of the status new special orders of the type start in; -1 when none is set.</summary>
        public int DefaultStatusID(SpecialOrderTypes type)
        {
            SpecialOrderStatusDynamic status = Find(s => s.DefaultFor == type);
            return status == null ? -1 : status.ID;
        }

    }
}
