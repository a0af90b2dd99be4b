namespace SAP.LogonControlEx
{
    class VersionInfo
    {
        /// <summary>
        /// ProductVersion is joined from constants: "810" + " " + "Final Release - 64bit" gives
        /// "810 Final Release - 64bit".
        /// </summary>
        internal struct product
        {
            /**
            * The file version is stored in this string. If the both numbers
            * major_version and minor_version are used because the patch level
            * and patch number numbers are all zero. The version format is
            * major_version "." minor_version ["." patch_level ["." patch_no]].
            * For build_no counts the resulting changelist ID.
            */
            public const string FileVersion = "8100.1.0";

            /**
            * The product version is stored in this string: release_no_buildtime-string
            */
            public const string ProductVersion = SAPPC_RELEASE + SAPPC_VERSION_SEPTEXT + SAPPC_RELEASE_TEXT;
        }
        /**
         * Company name
         */
        public const string CompanyName = "Example Soft, Springfield";

        /**
        * Copyright note
        */
        public const string LegalCopyright = "Copyright (C) Example Soft 1993-2026";

        /**
        * File version description
        */
        public const string FileDescription = "SAP NCO3 Logon Control";

        /**
        * Internal file name
        */
        public const string InternalName = "-";

        /**
        * Original file name
        */
        public const string OriginalFilename = "-";

        /**
        * Product name
        */
        public const string ProductName = "SAP GUI for Windows";

        /**
        * SCM Hint
        */
        public const string SAP_Hint = "-";

        public const string Comments = "";

        public const string Build_No = "2308785";

        /// <summary>
        /// FileVersion is a separate literal. Changing SAPPC_RELEASE_NO, SAPPC_PATCH_LEVEL_STR or
        /// SAPPC_PATCH_NO_STR does not change it.
        /// </summary>
        public const string SAPPC_RELEASE_NO = "8100";

        public const string SAPPC_RELEASE = "810";

        public const string SAPPC_VERSION_SEP = ".";

        /// <summary>
        /// ProductVersion uses this space as its separator, not SAPPC_VERSION_SEP.
        /// </summary>
        public const string SAPPC_VERSION_SEPTEXT = " ";

        public const string SAPPC_RELEASE_TEXT = "Final Release - 64bit";

        public const string SAPPC_PATCH_LEVEL_STR = "1";

        public const string SAPPC_PATCH_NO_STR = "0";
    }
}
