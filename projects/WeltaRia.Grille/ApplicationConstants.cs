using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>Fixed names of the client (the editor keeps the same value in its own copy).</summary>
    public static class ApplicationConstants
    {
        /// <summary>
        /// The master brand's subfolder, with a leading backslash so it can be appended to a folder path.
        /// </summary>
        public static readonly string m_cMainPK = "\\MainPK";
    }
}
