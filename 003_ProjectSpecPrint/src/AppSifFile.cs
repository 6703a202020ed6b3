using System.Windows.Forms;
using ProjectSpecPrint.Util;

namespace ProjectSpecPrint
{
    /// <summary>
    /// Process-wide static values shared by the whole application. They start as null and are kept
    /// until reassigned.
    /// </summary>
    public static class AppSifFile
    {
        private static string _sifNM;
        private static string _sifFilePath ;
        private static string m_SIFName_Tmp;
        

        public static string sifFileName
        {
            get
            {
                return _sifNM;
            }
            set
            {
                _sifNM = value;
            }
        }

        public static string sifFilePath
        {
            get
            {
                return _sifFilePath;
            }
            set
            {
                _sifFilePath = value;
            }
        }

        /// <summary>
        /// Any value is kept without checks, including null.
        /// </summary>
        public static string TempPrintSif
        {
            get
            {
                return m_SIFName_Tmp;
            }
            set
            {
                m_SIFName_Tmp = value;
            }
        }
    }
}
