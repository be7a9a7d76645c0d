/*
 * Gathers shared sentinel values, display strings, file names, file extensions and two user Guids.
 * Most members are compile-time consts. The two version file names and the two Guids are static
 * properties with private setters, which only the static constructor fills.
 */
namespace TormeVex.Constants
{
    public static class GeneralConstants
    {
        /// <summary>
        /// Being const, these values are copied into the calling assemblies at compile time, so a
        /// change only reaches callers after they are rebuilt.
        /// </summary>
        public const float UNDEFINED = -1E+09F;
        public const string UNDEFINED_STR = "-999999999";
        public const string TO_BE_DETERMINED = "T.B.D.";
        public const string EMPTY_FIELD = "---";
        public static string APP_VERSION_FILE { get; private set; }
        public static string CUSTOM_APP_VERSION_FILE { get; private set; }
        public const string LINE_ITEM_MASTER_SYNC_ISSUE = "This quote is missing line item information.  Please re-import the quote by right-clicking on it in the project tree and choosing Download From Server -> Force Download of All Lines";
        public const string PK_DATABASE_NAME = "ParadigmPlus.mdb";           
        public const string LAST_PK_ACCESS_FILE = "pk_access.txt";
        /// <summary>
        /// This is a static field rather than a const, so any code can reassign it at run time.
        /// </summary>
        public static string DEBUGProjectsDirectory = @"C:\Projects\";
        public const string STANDARD_DATE_FORMAT = "yyyy-MM-dd";
        public const string ATTRIBUTE_DISPLAY_NO_ANSWER = "N/A";
        public const string PK_SQLITE_DATABASE_NAME = "ParadigmPlus.db3";
        public const string PK_DAT_FILE_NAME = "PKInfo.dat";

        /// <summary>
        /// Order Process User ID
        /// </summary>
        public static System.Guid OrderProcessUserID { get; private set; }

        /// <summary>
        /// PK Update User ID
        /// </summary>
        public static System.Guid PKUpdateUserID { get; private set; }

        //Hot Fix Files
        public const string PATCH_FILE_EXTENSION = ".patch";
        public const string MANUAL_FILE_EXTENSION = ".manual";
        /// <summary>
        /// This value equals PATCH_FILE_EXTENSION followed by MANUAL_FILE_EXTENSION, so a file name
        /// with this ending also ends with MANUAL_FILE_EXTENSION.
        /// </summary>
        public const string PATCH_MANUAL_FILE_EXTENSION = ".patch.manual";

        /// <summary>
        /// Runs once, before any static member of the class is first accessed.
        /// </summary>
        static GeneralConstants()
        {
            APP_VERSION_FILE = "FENMERO_App.ver";
            CUSTOM_APP_VERSION_FILE = "FENMERO_CustomApp.ver";
            OrderProcessUserID = new System.Guid("87C1044F-E3F7-488F-91A8-86309DC3F792");
            PKUpdateUserID = new System.Guid("e3b25c14-8c8b-475e-ad50-63377bea0ffb");
        }

        /// <summary>
        /// Line Extra Field ID for the Touch Quote QuoteLineHashCodeList Field that stores the hash code for the line items inside Parent and Combo Lines
        /// </summary>
        public const string SKU_HASHCODE_LINE_EXTRAFIELD_NAME = "StockUnitHashCodeList";

    }
}
