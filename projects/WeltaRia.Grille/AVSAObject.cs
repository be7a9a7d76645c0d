using System;
using System.Collections.Generic;
using System.IO;
using TormeVex.ProductGroups;
using System.Collections;
using TormeVex;

namespace WeltaRia
{
    /// <summary>
    /// What the program hands every PK script object (window set, window, grille, wrapping,
    /// parametric, library, mull group): the brand's data access, the PK library, the settings,
    /// user and client it runs for, and the property bag the objects share.
    /// </summary>
    public abstract class AVSAObject
    {
        public WeltaRia.Data.IDataAccess DataAccess { get; set; }
        public AVSALibrary LibraryObject { get; set; }
        public bool DebugMode { get; set; }
        public bool RemoteMode { get; set; }
        public WeltaRia.Data.ConfigNameValue ConfigNameValues { get; set; }
        public string UserSecurityXML { get; set; }
        public ZALDETIA.User.clsUser UserObject { get; set; }
        public ClientInfo clientInfo { get; set; }
        public ParadigmPerformanceList paradigmPerformanceList { get; set; }
        public Hashtable PropertyBag { get; set; }
        public ParadigmPlusAppConfig ParadigmPlusAppConfig { get; set; }

        /// <summary>The settings, typed (ParadigmPlusAppConfig as the program sets it).</summary>
        public ParadigmPlusAppConfig ParadigmPlusAppConfigTyped
        {
            get { return ParadigmPlusAppConfig; }
        }
    }
}
