/*
 * Gives typed access to the conformance rules library's localized texts, looked up by key in the
 * PKConformanceRulesLibrary.Strings resources embedded in this assembly. A single ResourceManager
 * is created on first use and then shared. Every property asks it for its key in the culture held
 * by Culture, so setting Culture once switches the language of every later lookup. The texts
 * include the table labels that ImageValidationHelper puts in its queries and matches in its
 * validation output, the image resolution labels and the rule messages.
 */
namespace PKConformanceRulesLibrary {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc. (Strings.resx beside it).
    /// </summary>
    internal class Strings {

        /// <summary>
        /// Null until the ResourceManager getter is first read; only that getter assigns it.
        /// </summary>
        private static global::System.Resources.ResourceManager resourceMan;

        /// <summary>
        /// Null unless Culture is set, in which case GetString falls back to the current thread's
        /// UI culture.
        /// </summary>
        private static global::System.Globalization.CultureInfo resourceCulture;

        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                // The manager is made on the first read and not at type load, so code that never
                // looks up a text never builds it. Every later read returns the same instance.
                if (object.ReferenceEquals(resourceMan, null)) {
                    // The base name is the namespace plus the resource file name, and it must
                    // match the embedded resources' name for any lookup to find them.
                    resourceMan = new global::System.Resources.ResourceManager("PKConformanceRulesLibrary.Strings", typeof(Strings).Assembly);
                }
                return resourceMan;
            }
        }

        internal static global::System.Globalization.CultureInfo Culture {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        /// <summary>
        /// Each property passes its own name as the key, so renaming a property without renaming
        /// its resource entry makes GetString return null. These table labels are also the
        /// TableName values that ValidateFromDatabase matches, so a rule's table list must carry
        /// the same localized text.
        /// </summary>
        internal static string Answers {
            get { return ResourceManager.GetString("Answers", resourceCulture); }
        }

        internal static string DimensionAnswers {
            get { return ResourceManager.GetString("DimensionAnswers", resourceCulture); }
        }

        internal static string GrilleAppAnswers {
            get { return ResourceManager.GetString("GrilleAppAnswers", resourceCulture); }
        }

        internal static string GrilleApps {
            get { return ResourceManager.GetString("GrilleApps", resourceCulture); }
        }

        internal static string GrillePatterns {
            get { return ResourceManager.GetString("GrillePatterns", resourceCulture); }
        }

        internal static string LayoutAnswers {
            get { return ResourceManager.GetString("LayoutAnswers", resourceCulture); }
        }

        internal static string MaxHorizontalResolutionColon {
            get { return ResourceManager.GetString("MaxHorizontalResolutionColon", resourceCulture); }
        }

        internal static string MaxVerticalResolutionColon {
            get { return ResourceManager.GetString("MaxVerticalResolutionColon", resourceCulture); }
        }

        internal static string MinHorizontalResolutionColon {
            get { return ResourceManager.GetString("MinHorizontalResolutionColon", resourceCulture); }
        }

        internal static string MinVerticalResolutionColon {
            get { return ResourceManager.GetString("MinVerticalResolutionColon", resourceCulture); }
        }

        internal static string MullAnswers {
            get { return ResourceManager.GetString("MullAnswers", resourceCulture); }
        }

        internal static string MullValues {
            get { return ResourceManager.GetString("MullValues", resourceCulture); }
        }

        internal static string Mulls {
            get { return ResourceManager.GetString("Mulls", resourceCulture); }
        }

        internal static string ResolutionCriteria {
            get { return ResourceManager.GetString("ResolutionCriteria", resourceCulture); }
        }

        internal static string RoomAnswers {
            get { return ResourceManager.GetString("RoomAnswers", resourceCulture); }
        }

        internal static string TheConformanceRuleIsNotSupportedInThisContext {
            get { return ResourceManager.GetString("TheConformanceRuleIsNotSupportedInThisContext", resourceCulture); }
        }

        internal static string TheFollowingImagesCouldNotBeLoaded {
            get { return ResourceManager.GetString("TheFollowingImagesCouldNotBeLoaded", resourceCulture); }
        }

        internal static string TheFollowingImagesDoNotMeetTheAboveCriteria {
            get { return ResourceManager.GetString("TheFollowingImagesDoNotMeetTheAboveCriteria", resourceCulture); }
        }

        internal static string ThePKImagesPathForTheEnvironmentDoesNotExist {
            get { return ResourceManager.GetString("ThePKImagesPathForTheEnvironmentDoesNotExist", resourceCulture); }
        }

        internal static string ThereMustBeAtLeastOneNumericImageResolutionParameterForTheRule {
            get { return ResourceManager.GetString("ThereMustBeAtLeastOneNumericImageResolutionParameterForTheRule", resourceCulture); }
        }

        internal static string WindowDimensionAnswers {
            get { return ResourceManager.GetString("WindowDimensionAnswers", resourceCulture); }
        }

        internal static string WindowGroupDimensionAnswers {
            get { return ResourceManager.GetString("WindowGroupDimensionAnswers", resourceCulture); }
        }

        /// <summary>
        /// Like the other answer labels, this is the TableName label of the WrappingAnswers select
        /// built by GetAnswersSqlCommand.
        /// </summary>
        internal static string WrappingAnswers {
            get { return ResourceManager.GetString("WrappingAnswers", resourceCulture); }
        }
    }
}
