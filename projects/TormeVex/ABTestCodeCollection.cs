/*
 * A list of A/B test codes found by code, using ordinal string equality. AddTestCode adds a code
 * even when one with the same code is already held, so callers that need uniqueness call
 * HasTestCode first.
 */
using System.Collections.Generic;
using System;
namespace TormeVex
{
    public partial class ABTestCodeCollection : List<ABTestCode>
    {
        public bool HasTestCode(string code)
        {
            return Exists(testCode => testCode.Code == code);
        }

        public void AddTestCode(string code, string actionCode, ABTestGroup testGroup, ABTestGroupReason reason)
        {
            Add(new ABTestCode { Code = code, ActionCode = actionCode, TestGroup = testGroup, Reason = reason });
        }

    }
}
