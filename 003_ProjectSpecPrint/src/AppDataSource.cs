/*
 * Keeps a database file path in a static property and builds from it a Jet OLE DB connection
 * string, along with fixed SQL text for the report. One query joins the header, master, total and
 * CIF master tables on SIF_ID, and another reads CIF header fields. GetTableName opens a
 * connection and looks up a table name in the schema.
 */
using System;
using System.Data.OleDb;
using System.Data;

namespace ProjectSpecPrint
{
    public static class AppDataSource
    {
        /// <summary>
        /// Shared by the whole process and null until assigned; DataConnection reads it again on
        /// every call.
        /// </summary>
        private static string _sifdatasource;

        public static string sifDataSource
        {
            get
            {
                return _sifdatasource;
            }
            set
            {
                _sifdatasource = value;
            }
        }

        public static string DataConnection()
        {
            // The path goes into Data Source as given, so it must be the full path of the database
            // file.
            return string.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};", sifDataSource);
        }

        public static string RecordSource()
        {
            // Inner joins keep only SIF_IDs that exist in all four tables; rows come back in
            // SifMaster line-number order.
            return "SELECT *  FROM ((SifHeaders INNER JOIN SifMaster ON SifHeaders.[SIF_ID] = SifMaster.[SIF_ID]) INNER JOIN sifTotal ON SifHeaders.[SIF_ID] = sifTotal.[SIF_ID]) INNER JOIN CIFMaster ON SifHeaders.[SIF_ID] = CIFMaster.[SIF_ID] ORDER BY SifMaster.[Line_Number];"; ;
        }

        public static string sqlCIFInfo()
        {
            // DISTINCT merges identical CIFMaster rows, and Description is renamed
            // AddChargeDescription so it does not collide with other columns.
            return @"SELECT DISTINCT CIFMaster.PONumber,CIFMaster.POType,CIFMaster.ContractNumber,CIFMaster.ContractRevNumber,CIFMaster.OrderType,CIFMaster.AuthorizedBy,CIFMaster.CustPO,CIFMaster.ShipDate,CIFMaster.InstallDate,CIFMaster.BillType,CIFMaster.AdditionalCharges,CIFMaster.Description AS [AddChargeDescription],CIFMaster.Setup,CIFMaster.SalesName,CIFMaster.SalesNumber,CIFMaster.ServiceName,CIFMaster.Sold_Code,CIFMaster.Sold_Company,CIFMaster.Sold_Addr,CIFMaster.Sold_City,CIFMaster.Sold_State,CIFMaster.Sold_Zip,CIFMaster.Sold_Country,CIFMaster.Sold_ContactName,CIFMaster.Sold_ContactPhone,CIFMaster.Sold_Fax,CIFMaster.Ship_Code,CIFMaster.Ship_Company,CIFMaster.Ship_Addr,CIFMaster.Ship_City,CIFMaster.Ship_State,CIFMaster.Ship_Zip,CIFMaster.Ship_Country,CIFMaster.Ship_Name,CIFMaster.Ship_Phone,CIFMaster.Ship_Fax,CIFMaster.Comments,CIFMaster.ShippingNotes FROM  CIFMaster;"; ;
        }

        /// <summary>
        /// Returns tblName when a table, view or link has exactly that name (case-sensitive);
        /// otherwise it returns the last such name scanned, or null if there is none or an
        /// exception occurs.
        /// </summary>
        static string GetTableName(string connString, string tblName)
        {
            string tbl = null;
            OleDbConnection conn = new OleDbConnection(connString);
            try
            {
                conn.Open();
                DataTable objTable = conn.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, null);

                foreach (DataRow dr in objTable.Rows)
                {
                    // Upper-casing TABLE_TYPE lets the comparison below match whatever case the
                    // provider returns.
                    string tableType = dr["TABLE_TYPE"].ToString().ToUpper();
                    if (tableType == "TABLE" || tableType == "VIEW" || tableType == "LINK")
                    {
                        tbl = dr["TABLE_NAME"].ToString();

                        if (tbl == tblName)
                            break;
                    }
                }

                conn.Close();

            }
            catch { }
            return tbl;
        }
    }
}
