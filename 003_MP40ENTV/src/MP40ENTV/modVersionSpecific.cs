#region Using Directives

using System;
using System.Windows.Forms;
using System.Diagnostics;
using System.Drawing.Imaging;
using System.IO.Compression;
using System.Data.SqlClient;

#endregion
namespace MP40ENTV
{
    #region "Mod Version Specific"

    /// <summary>
    /// Shared names for this build; _ProductCode also forms the settings file name, e.g.
    /// "MP40ENT.INI".
    /// </summary>
    static class modVersionSpecific
    {
        // Product Code Constant is used to define the Window title and the INI Name
        public static string _ProductCode = "MP40ENT";

        // Constants used in the EventLog
        public static string _ProgramGroupName = "MessagePoint";
        /// <summary>
        /// Name and company strings for event log entries; keep them matching what the log source
        /// expects.
        /// </summary>
        public static string _ProgramName = "MessagePoint";
        public static string _ProgramCompany = "ValneRio";
        public static string _EventLogName = "MessagePoint";

    }
    #endregion
}
