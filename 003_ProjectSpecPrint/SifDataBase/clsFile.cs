namespace SifDataBase
{
    /// <summary>
    /// Names the files of the last successful clsMain.CreateSifDatabase. The paths are kept in
    /// static state, so every new clsFile sees them; both are null before the first success.
    /// </summary>
    public class clsFile
    {
        private static string _mdbPath;
        private static string _sifPath;

        /// <summary>
        /// The SIF database (an SQLite file standing in for the Access file) in the temp folder.
        /// </summary>
        public string MDBPath()
        {
            return _mdbPath;
        }

        /// <summary>
        /// The SIF file the database was built from, as it was passed in.
        /// </summary>
        public string ActiveSifPath()
        {
            return _sifPath;
        }

        internal static void SetActive(string mdbPath, string sifPath)
        {
            _mdbPath = mdbPath;
            _sifPath = sifPath;
        }
    }
}
