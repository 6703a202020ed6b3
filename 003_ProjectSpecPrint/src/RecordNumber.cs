/*
 * Supplies a running record number: each setRecordNumber call increments the shared
 * AppGlobal.RecNumber and returns the new value as text.
 */
using ProjectSpecPrint.Util;
using C1.C1Report;

namespace ProjectSpecPrint
{
    class RecordNumber : Field
    {
        public RecordNumber() { }
        //=========================
        public static string setRecordNumber()
        {           
            AppGlobal.RecNumber++;
            return AppGlobal.RecNumber.ToString();
        }
    }
}
