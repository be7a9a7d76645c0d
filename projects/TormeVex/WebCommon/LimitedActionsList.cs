/*
 * A list of LimitedActions; the capacity constructor only preallocates storage.
 */
using System;
using System.Collections.Generic;

namespace WeltaRia.WebCommon
{
    public class LimitedActionsList : List<LimitedActions>
    {
        public LimitedActionsList()
        {
        }

        public LimitedActionsList(int capacity) : base(capacity)
        {
        }

    }
}
