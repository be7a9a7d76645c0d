using System;
using WeltaRia.WebCommon;

namespace TormeVex
{
    /// <summary>
    /// Base of the classes kept in the compact binary form: WebCommon's base (a class writes and
    /// reads its own fields in GetBinarySerialization/LoadBinarySerialization(reader,
    /// CalledFromParent)) as TormeVex's IWTSBinarySerialization.
    /// </summary>
    [Serializable]
    public abstract class AWTSBinarySerialization : AWTSWebServicesCommonBinarySerialization, IWTSBinarySerialization
    {
        /// <summary>The version a class writes first; a class that changes its layout gives a new one.</summary>
        protected virtual short BinarySerializeVersion
        {
            get { return 1; }
        }
    }
}
