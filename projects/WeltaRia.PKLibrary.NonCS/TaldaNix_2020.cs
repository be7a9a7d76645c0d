/*
 * Declares one part of the partial class TaldaNix_2020, which derives from VSAPKLibrary.
 */
using Microsoft.VisualBasic;
using System.Data.SqlClient;
using WeltaRia.PKLibrary;
using System.Windows.Forms;
using ZALDETIA.PK2;

namespace WeltaRia.PKLibrary
{
    public partial class TaldaNix_2020:VSAPKLibrary
    {
        /// <summary>
        /// Adds no setup beyond the base class's parameterless constructor.
        /// </summary>
        public TaldaNix_2020()
        {
        }
    }
}
