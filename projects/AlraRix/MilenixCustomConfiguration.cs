/*
 * Reads a configuration XML element once and applies a client ID override to the Azure login
 * helpers. Only children named ClientIDOverride are acted on, and all other elements are ignored.
 */
using AlraRix;
using System.Xml;


namespace AlraRix
{
    public static class MilenixCustomConfiguration
    {
        public static string ClientIDOverride { get; set; }

        private static bool m_bIsLoaded = false;

        public static void LoadXML(XmlElement element)
        {
            // A null element leaves the flag unset, so a later call with real XML still loads.
            if (element != null && !m_bIsLoaded)
            {
                XmlElement e;
                foreach (XmlNode node in element.ChildNodes)
                {
                    e = node as XmlElement;
                    if (e != null)
                    {

                        switch (e.Name)
                        {
                            case "ClientIDOverride":
                                ClientIDOverride = e.InnerText;
                                // Each matching element replaces the client, so the last one wins,
                                // and it only affects authentications made after this call.
                                AzureLoginHelpers.PublicClientApp = new Microsoft.Identity.Client.PublicClientApplication(ClientIDOverride);
                                break;
                        }
                    }
                }
                m_bIsLoaded = true;
            }
        }

    }
}
