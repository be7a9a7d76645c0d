using System.Collections;
using System.Linq;
using TormeVex;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The DEC-mode logic the configurator (WeltaRia.Client) calls and the session does not.</summary>
    public partial class BusinessLogicDEC
    {
        /// <summary>
        /// The title of a configuration dialog. Nothing in the tree shows more of it than its arguments:
        /// it is the name of the client the configurator runs for, or empty when none is known.
        /// </summary>
        public static string GetDECFormTitle(ParadigmPlusAppConfig appConfig, ClientInfo clientInfo)
        {
            return clientInfo?.ClientName ?? string.Empty;
        }

        /// <summary>
        /// What runs on a window group before an editor is built around it. Nothing in the tree shows
        /// what it does: the group is left as it is.
        /// </summary>
        public static void PerformPreEditProcessing(AWindowGroup windowGroup, bool fullProcessing = false)
        {
        }

        /// <summary>The DEC-mode completeness of a unit from the limitations its window group calculated.</summary>
        public static bool DetermineIfUnitComplete(AWindowGroup windowGroup, ArrayList limitations)
        {
            var limitationList = new LimitationList();
            limitationList.AddRange(limitations.OfType<Limitations>());
            return DetermineIfUnitComplete(limitationList, CurrentConfiguratorState.DEC, windowGroup);
        }
    }
}
