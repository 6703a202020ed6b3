using System.Text;

namespace SifDataBase
{
    /// <summary>
    /// Reads values of one INI file through the managed private-profile functions (stubs/PrivateProfile).
    /// </summary>
    public class clsIniFile
    {
        private readonly string _path;

        public clsIniFile(string path)
        {
            _path = path;
        }

        /// <summary>
        /// Section and key names ignore case. A missing file, section or key gives def.
        /// </summary>
        public string GetString(string section, string key, string def)
        {
            StringBuilder value = new StringBuilder(2048);
            Stubs.PrivateProfile.GetPrivateProfileString(section, key, def, value, value.Capacity, _path);
            return value.ToString();
        }
    }
}
