/*
 * Gives typed access to the WeltaRia.AppConfiguration.Resources.Strings resources: each string
 * property asks the shared ResourceManager for its key in the chosen Culture.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.AppConfiguration.Resources {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc. (Strings.resx beside it).
    /// </summary>
    public class Strings {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                // Built on the first read and reused after that; its base name must match the
                // embedded resource's full name, or lookups throw
                // MissingManifestResourceException.
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("WeltaRia.AppConfiguration.Resources.Strings", typeof(Strings).Assembly);
                }
                return resourceMan;
            }
        }

        public static global::System.Globalization.CultureInfo Culture {
            // Null until set, and then lookups use the current thread's UI culture.
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        public static string ProductSelectionHeaderName {
            // Null when neither the culture nor its fallbacks hold the key.
            get { return ResourceManager.GetString("ProductSelectionHeaderName", resourceCulture); }
        }

        public static string StartingAtPrice {
            get { return ResourceManager.GetString("StartingAtPrice", resourceCulture); }
        }
    }
}
