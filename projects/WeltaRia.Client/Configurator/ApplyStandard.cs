using System;
using WeltaRia.Data;

namespace WeltaRia
{
    /// <summary>
    /// Applies a saved standard to a window set or a window: the standard's text is loaded back into it
    /// (a window set's through LoadStandardSerialization, a window's through LoadSerialization), and the
    /// window keeps the standard it was matched to. The load's messages are returned.
    /// </summary>
    public class ApplyStandard
    {
        /// <summary>The window set's standard from its stored text.</summary>
        public string ApplyStandardToWindowSet(AWindowset windowset, string standardXML, IAppDataAccess dataAccess, bool newIDs, bool checkPKUpdate, Standard standard)
        {
            if (string.IsNullOrEmpty(standardXML))
                return string.Empty;
            return windowset.LoadStandardSerialization(standardXML, checkPKUpdate, null);
        }

        /// <summary>The window set's standard from its class: its text is read from the brand.</summary>
        public string ApplyStandardToWindowSet(AWindowset windowset, IAppDataAccess dataAccess, Standard standard, AnsweredBy answeredBy)
        {
            if (standard == null)
                return string.Empty;
            return ApplyStandardToWindowSet(windowset, dataAccess.GetWindowSetStandard(standard.ID), dataAccess, false, true, standard);
        }

        /// <summary>The window's standard from its stored text; the window keeps the standard's ID (none when there is no class).</summary>
        public string ApplyStandardToWindow(AWindowset windowset, AWindow window, string standardXML, IAppDataAccess dataAccess, bool newIDs, bool checkPKUpdate, Guid groupID, Standard standard, AnsweredBy answeredBy)
        {
            string messages = string.IsNullOrEmpty(standardXML) ? string.Empty : window.LoadSerialization(standardXML, checkPKUpdate);
            window.StandardID = standard == null ? Guid.Empty : standard.ID;
            return messages;
        }
    }
}
