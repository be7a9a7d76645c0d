using System;
using System.Collections.Generic;

namespace WeltaRia.BusinessLogic
{
    public partial class QuestionInformation
    {
        /// <summary>The windows (or mulls) the question is shown for, to which its answer goes.</summary>
        public List<Guid> UnitIDs { get; set; }
    }
}
