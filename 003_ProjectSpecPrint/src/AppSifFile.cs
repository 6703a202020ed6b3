/*
 * Holds the current SIF file name, its folder path and a temporary print value in static
 * properties, so one part of the program can set them and any other part can read them. The
 * properties store and return values without checking them, and each is null until assigned.
 */
using System.Windows.Forms;
using ProjectSpecPrint.Util;

namespace ProjectSpecPrint
{
    public static class AppSifFile
    {
        private static string _sifFileName;
        private static string _sifFilePath ;
        private static string _tempPrintSif;
        

        public static string sifFileName
        {
            get
            {
                return _sifFileName;
            }
            set
            {
                _sifFileName = value;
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

        public static string TempPrintSif
        {
            get
            {
                return _tempPrintSif;
            }
            set
            {
                _tempPrintSif = value;
            }
        }
    }
}
