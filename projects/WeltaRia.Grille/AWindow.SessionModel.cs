using System;

namespace WeltaRia
{
    public abstract partial class AWindow
    {
        /// <summary>"Standard" for a window made from a window standard (it keeps the standard's ID), else "Custom".</summary>
        public string WhatIsTheStandardStatus()
        {
            return StandardID == Guid.Empty ? "Custom" : "Standard";
        }
    }
}
