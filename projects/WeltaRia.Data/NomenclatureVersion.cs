/*
 * Holds one nomenclature version's data: an effective date, a role, the nomenclature, root node
 * and window set IDs, and backend and display names.
 */
using System;

namespace WeltaRia.Data
{
    /// <summary>A version of a brand's nomenclature.</summary>
    public class NomenclatureVersion
    {

        /// <summary>
        /// EffectiveFrom is DateTime.MinValue until set.
        /// </summary>
        public DateTime EffectiveFrom { get; set; }

        public NomenclatureRoles Role { get; set; }

        public int NomenclatureID { get; set; }

        public int RootNodeID { get; set; }

        public int WindowSetID { get; set; }

        public string NomenclatureBackendName { get; set; }

        public string VersionBackendName { get; set; }

        public string VersionDisplayName { get; set; }

        public string WindowSetDisplayName { get; set; }
    }
}
