/*
 * Gives typed access to the WeltaRia.ClassLibraryResource.Strings resources: the elevation,
 * visualization, call-size, egress and grid-header strings each ask the shared ResourceManager for
 * their key in Culture.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.ClassLibraryResource {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc. (Strings.resx beside it).
    /// </summary>
    public class Strings {

        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                // Built once on the first read; the base name has to match the embedded resource's
                // full name, or every lookup throws MissingManifestResourceException.
                if (object.ReferenceEquals(resourceMan, null)) {
                    resourceMan = new global::System.Resources.ResourceManager("WeltaRia.ClassLibraryResource.Strings", typeof(Strings).Assembly);
                }
                return resourceMan;
            }
        }

        public static global::System.Globalization.CultureInfo Culture {
            // Null by default, so each lookup uses the current thread's UI culture; setting it
            // changes what every property here returns.
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        public static string Elevation {
            // GetString gives null when neither the culture nor its fallbacks hold the key.
            get { return ResourceManager.GetString("Elevation", resourceCulture); }
        }

        public static string VisualizationText {
            get { return ResourceManager.GetString("VisualizationText", resourceCulture); }
        }

        public static string WindowCallSizeAnswerConstruction {
            get { return ResourceManager.GetString("WindowCallSizeAnswerConstruction", resourceCulture); }
        }

        public static string EgressIndicator {
            get { return ResourceManager.GetString("EgressIndicator", resourceCulture); }
        }

        /// <summary>
        /// The width and height headers are separate keys, so each can be localized on its own.
        /// </summary>
        public static string StandardGridWidthHeader {
            get { return ResourceManager.GetString("StandardGridWidthHeader", resourceCulture); }
        }

        public static string StandardGridHeightHeader {
            get { return ResourceManager.GetString("StandardGridHeightHeader", resourceCulture); }
        }
    }
}
