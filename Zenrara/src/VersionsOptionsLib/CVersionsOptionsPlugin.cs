/*
 * Converts the stored versions record setting between its config string and RecordOptions: "0"
 * reads as Yes and any other string as No, while setting Yes writes "0" and No writes "2".
 */
using Zenrara;

namespace VersionsOptionsLib
{
    public static class CVersionsOptionsPlugin
    {
        private const string STR_VERSIONS = "Versions";
        private const string STR_RECORDOPTIONS = "RecordOptions";

        internal const string  RECORD_ALWAYS_RECORD = "0";
 
        private const string RECORD_MANUAL = "2";

        /// <summary>
        /// The enum values equal the numbers in the config strings, but the property compares
        /// strings and never casts between them.
        /// </summary>
        public enum RecordOptions
        {
            Yes = 0,
            No = 2
        }

        public static RecordOptions RecordOption
        {
            get
            {
                var r = CConfig.ConfigZenrara.VersionsRecordOptions;
                // Any stored value other than "0", including null, reads as No.
                if (r == RECORD_ALWAYS_RECORD)
                {
                    return RecordOptions.Yes;
                }
                else
                {
                    return RecordOptions.No;
                }
            }
            set
            {
                if (value == RecordOptions.Yes)
                {
                    CConfig.ConfigZenrara.VersionsRecordOptions = RECORD_ALWAYS_RECORD;
                }
                else
                {
                    CConfig.ConfigZenrara.VersionsRecordOptions = RECORD_MANUAL;
                }
            }
        }
    }
}
