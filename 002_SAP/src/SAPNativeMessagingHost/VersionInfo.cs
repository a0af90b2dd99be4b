/*
 * Holds compile-time version and product strings for the native host as constants with no
 * behavior. The nested product struct carries the composed forms: FileVersion joins
 * SAPPC_RELEASE_NO, the patch level and the patch number with SAPPC_VERSION_SEP (8100.1.0).
 * ProductVersion joins SAPPC_RELEASE, SAPPC_VERSION_SEPTEXT and SAPPC_RELEASE_TEXT.
 */
namespace SAP.SAPNativeMessagingHost
{
    internal class VersionInfo
    {
        public const string Comments = "";
        public const string CompanyName = "SAP, Walldorf";
        public const string FileDescription = "SAP Native Host";
        public const string InternalName = "-";
        public const string LegalCopyright = "Copyright (C) SAP SE 1993-2026";
        public const string OriginalFilename = "-";
        public const string ProductName = "SAP GUI for Windows";
        public const string SAP_Hint = "-";
        public const string Build_No = "2308785";
        public const string SAPPC_RELEASE_NO = "8100";
        public const string SAPPC_RELEASE = "810";
        public const string SAPPC_VERSION_SEP = ".";
        public const string SAPPC_VERSION_SEPTEXT = " ";
        public const string SAPPC_RELEASE_TEXT = "Final Release - 64bit";
        public const string SAPPC_PATCH_LEVEL_STR = "1";
        public const string SAPPC_PATCH_NO_STR = "0";

        /// <summary>
        /// These are literals, not computed values, so they must be edited together with the parts
        /// above.
        /// </summary>
        internal struct product
        {
            public const string FileVersion = "8100.1.0";
            public const string ProductVersion = "810 Final Release - 64bit";
        }
    }
}
