using System.Runtime.InteropServices;
using System.Text;

namespace MP40ENTV
{
    /// <summary>
    /// Reads values from an INI file with kernel32's private-profile function, as modini does in the
    /// Visual Basic programs.
    /// </summary>
    class INI
    {
        private readonly string path;

        [DllImport("kernel32", CharSet = CharSet.Ansi)]
        private static extern int GetPrivateProfileString(string section, string key, string def, StringBuilder retVal, int size, string filePath);

        public INI(string path)
        {
            this.path = path;
        }

        /// <summary>
        /// An empty string when the value is missing.
        /// </summary>
        public string Read(string key, string section)
        {
            StringBuilder value = new StringBuilder(25000);
            GetPrivateProfileString(section, key, "", value, value.Capacity, path);
            return value.ToString();
        }
    }
}
