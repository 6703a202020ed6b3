/*
 * Tests that clsMain.CreateSifDatabase turns a .sif text file into an SQLite database in the temp
 * folder, and that clsFile then reports the database path and the source file. Each test builds
 * the database from Example.sif through CreateExample and reads tables back through Query as rows
 * keyed by column name. Dispose deletes whichever database clsFile names when the test ends, so a
 * test that makes a second database deletes the first one itself. The checks cover item rows,
 * per-line arithmetic, totals, header and CIF rows, half-cent rounding, the RecordSource query,
 * and failing input that must leave the earlier database in place.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Mono.Data.Sqlite;
using SifDataBase;
using Xunit;

namespace ProjectSpecPrint.Tests
{
    /// <summary>
    /// One class, so the tests that create databases (and share clsFile's state) run one at a time.
    /// </summary>
    public class SifDataBaseTests : IDisposable
    {
        /// <summary>
        /// Example.sif is looked up beside the test assembly, so it must be copied to the build
        /// output.
        /// </summary>
        static readonly string ExampleSif = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Example.sif");

        /// <summary>
        /// Every name the program's field lists know (MainForm.Implementation.cs UpdateFields, MainForm.DesignerEvents.cs).
        /// </summary>
        const string FieldListNames =
            "Expanded_Description Extended_Description Taxable Table_of_Contents Part_Classification Model_Description KeyNumber " +
            "Special_Number Report_Note SIF_Note CompletePicPath ImageFile Volume Extended_Volume Weight Extended_Weight Carton " +
            "Tag_1 Tag_2 Tag_3 Tag_4 Tag_5 Option_Code Option_Description Option_Code_and_Description Option_Code_Horizontal " +
            "Option_Description_Horizontal Option_Group Option_List_Price Option_List_Price_SUM Option_Note Option_Note_Description " +
            "Part_Number Part_Description Manufacturer_Code Enterprise_Code Enterprise_Description Generic_Code Quantity Record_Number " +
            "Extended_List_Price List_Price Price_Zone Sell_Percent Sell_Price Extended_Sell_Price Customer_Discount " +
            "Extended_Customer_Discount Extended_Margin_Dollars Margin_Dollars Margin_Percent Purchase_Percent Extended_Purchase_Price " +
            "Purchase_Price Total_Option_Descr Total_Options Total_Sell_Percent Total_Purchase_Percent Total_Margin_Percent " +
            "Total_Weight Total_Volume Total_List_Price Total_Sell_Price Total_Purchase_Price Total_Margin Total_Sell_Discount " +
            "Total_Additional_Charges Total_Sell_Order_Price Total_Purchase_Order_Price Total_Option_ListPrice Company_Name File_Path " +
            "File_Title Comments Shipping_Notes SIF_Name Saved_Date Saved_Time Authorized_By Sales_Name Sales_Number Service_Name " +
            "Service_Number Customer_PO Contract_Number Contract_Revision_Number PO_Number PO_Type Order_Type Bill_Type Ship_Address " +
            "Ship_City Ship_Code Ship_Company Ship_Country Ship_Fax Ship_Name Ship_Phone Ship_State Ship_Zip Ship_City_State_Zip " +
            "Ship_Date Install_Date Sold_Address Sold_City Sold_Code Sold_Company Sold_ContactName Sold_ContactPhone Sold_Country " +
            "Sold_Fax Sold_State Sold_Zip Sold_City_State_Zip Additional_Charges " +
            "SIF_ID CIF_ID ImageFile TypePath LockedListPrice CompletePicPath ID Add_Charge_Selections Line_Number";

        public void Dispose()
        {
            // xUnit disposes each test's instance after that test, so this removes the database of
            // every test that left clsFile naming one; with no path, nothing is deleted.
            string db = new clsFile().MDBPath();
            if (db != null)
                File.Delete(db);
        }

        /// <summary>
        /// Fails the test at once if creation returns false, so callers can rely on the returned
        /// path.
        /// </summary>
        static string CreateExample()
        {
            Assert.True(new clsMain().CreateSifDatabase("PSwin4.ini", ExampleSif));
            return new clsFile().MDBPath();
        }

        /// <summary>
        /// Each call opens its own connection, so it sees everything written before it. DBNull
        /// becomes null so tests can use Assert.Null, and a column name that appears twice in a
        /// result keeps the later value.
        /// </summary>
        static List<Dictionary<string, object>> Query(string db, string sql)
        {
            var rows = new List<Dictionary<string, object>>();
            using (var conn = new SqliteConnection("Data Source=" + db))
            {
                conn.Open();
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = sql;
                    using (var reader = cmd.ExecuteReader())
                        while (reader.Read())
                        {
                            var row = new Dictionary<string, object>();
                            for (int i = 0; i < reader.FieldCount; i++)
                                row[reader.GetName(i)] = reader.IsDBNull(i) ? null : reader.GetValue(i);
                            rows.Add(row);
                        }
                }
            }
            return rows;
        }

        static string[] TempDatabases()
        {
            // Files named SifData_* in the temp folder are what the tests count as created
            // databases, so comparing two listings shows whether a call made one.
            return Directory.GetFiles(Path.GetTempPath(), "SifData_*");
        }

        [Fact]
        public void ExampleSifGivesItsRowsValuesAndTotals()
        {
            string db = CreateExample();
            Assert.StartsWith(Path.GetTempPath(), db);
            Assert.Equal(ExampleSif, new clsFile().ActiveSifPath());

            // SQLite hands integer columns back as Int64, hence the 1L, 2L, 3L below.
            var items = Query(db, "SELECT * FROM SifMaster ORDER BY Line_Number");
            Assert.Equal(new[] { "DSK6030", "CHR200", "FIL3D" }, items.Select(r => r["Part_Number"]));
            Assert.Equal(new object[] { 1L, 2L, 3L }, items.Select(r => r["Record_Number"]));
            var desk = items[0];
            Assert.Equal("Desk, 60 x 30, laminate top", desk["Part_Description"]);
            Assert.Equal("ACM", desk["Manufacturer_Code"]);
            Assert.Equal("DESK", desk["Generic_Code"]);
            // Desk: 2 at 850 list gives 1700; sell 510 is 60% of list; customer discount 340 = 850
            // - 510; margin 127.5 = 510 - 382.5, which is 25% of the sell price; each Extended_
            // value is the unit value times 2.
            Assert.Equal(2.0, desk["Quantity"]);
            Assert.Equal(850.0, desk["List_Price"]);
            Assert.Equal(1700.0, desk["Extended_List_Price"]);
            Assert.Equal(510.0, desk["Sell_Price"]);
            Assert.Equal(1020.0, desk["Extended_Sell_Price"]);
            Assert.Equal(382.5, desk["Purchase_Price"]);
            Assert.Equal(765.0, desk["Extended_Purchase_Price"]);
            Assert.Equal(340.0, desk["Customer_Discount"]);
            Assert.Equal(127.5, desk["Margin_Dollars"]);
            Assert.Equal(255.0, desk["Extended_Margin_Dollars"]);
            Assert.Equal(25.0, desk["Margin_Percent"]);
            Assert.Equal(190.0, desk["Extended_Weight"]);
            Assert.Equal(25.0, desk["Extended_Volume"]);
            Assert.Equal("Room 201", desk["Tag_1"]);
            Assert.Equal("Open office", desk["Tag_2"]);
            Assert.Null(desk["Tag_3"]);
            // Several options sit in one column, separated by CRLF in the stacked forms and by ",
            // " in the horizontal one.
            Assert.Equal("WAL\r\nGRM", desk["Option_Code"]);
            Assert.Equal("WAL Walnut laminate\r\nGRM Black grommet", desk["Option_Code_and_Description"]);
            Assert.Equal("Walnut laminate, Black grommet", desk["Option_Description_Horizontal"]);
            Assert.Equal(35.0, desk["Option_List_Price_SUM"]);
            // Margin percent is kept to two decimals, as 23.08 here.
            Assert.Equal(23.08, items[1]["Margin_Percent"]);
            Assert.Equal("Deliver assembled", items[1]["SIF_Note"]);
            Assert.Equal("SP-7", items[2]["Special_Number"]);
            Assert.Null(items[2]["Option_Code"]);

            // The totals row follows the lines: margin 598.5 = 2478 - 1879.5; sell discount 1512 =
            // 3990 - 2478; sell order price 2628 = 2478 + 150 additional charges; sell percent
            // 37.89 = 1512 / 3990 and margin percent 24.15 = 598.5 / 2478, both to two decimals.
            var total = Query(db, "SELECT * FROM sifTotal").Single();
            Assert.Equal(3990.0, total["Total_List_Price"]);
            Assert.Equal(2478.0, total["Total_Sell_Price"]);
            Assert.Equal(1879.5, total["Total_Purchase_Price"]);
            Assert.Equal(598.5, total["Total_Margin"]);
            Assert.Equal(1512.0, total["Total_Sell_Discount"]);
            Assert.Equal(150.0, total["Total_Additional_Charges"]);
            Assert.Equal(2628.0, total["Total_Sell_Order_Price"]);
            Assert.Equal(37.89, total["Total_Sell_Percent"]);
            Assert.Equal(24.15, total["Total_Margin_Percent"]);
            Assert.Equal(430.0, total["Total_Weight"]);
            Assert.Equal(75.0, total["Total_Volume"]);
            Assert.Equal(3L, total["Total_Options"]);
            Assert.Equal(310.0, total["Total_Option_ListPrice"]);

            var header = Query(db, "SELECT * FROM SifHeaders").Single();
            Assert.Equal("Example", header["SIF_Name"]);
            Assert.Equal("Example.sif", header["File_Title"]);
            Assert.Equal("Lakeside Office Interiors", header["Company_Name"]);
            // Saved_Date comes from the .sif file's last write time in the current culture's short
            // date form, not from text in the file.
            Assert.Equal(File.GetLastWriteTime(ExampleSif).ToShortDateString(), header["Saved_Date"]);
            var cif = Query(db, "SELECT * FROM CIFMaster").Single();
            Assert.Equal("PO-24017", cif["PO_Number"]);
            Assert.Equal("Portland, OR 97201", cif["Ship_City_State_Zip"]);
            Assert.Null(cif["Sold_City_State_Zip"]);

            // a half cent rounds away from zero: 378.25 at 30% off is 264.775
            string half = Path.GetTempFileName();
            File.WriteAllText(half, "PN=HALF\r\nQT=1\r\nPL=378.25\r\nS%=30\r\n");
            // The first database is deleted here because Dispose deletes only the path clsFile
            // reports last, which the next call replaces.
            File.Delete(db);
            Assert.True(new clsMain().CreateSifDatabase("PSwin4.ini", half));
            File.Delete(half);
            Assert.Equal(264.78, Query(new clsFile().MDBPath(), "SELECT * FROM sifTotal").Single()["Total_Sell_Price"]);
        }

        [Fact]
        public void RecordSourceGivesOneRowPerItemWithEveryFieldListColumn()
        {
            // RecordSource gives the SQL the reports use; it runs against the example database to
            // show it returns one row per item.
            var rows = Query(CreateExample(), ProjectSpecPrint.AppDataSource.RecordSource());
            Assert.Equal(new object[] { 1L, 2L, 3L }, rows.Select(r => r["Line_Number"]));
            // Every name a field list can offer must be a column of that row, or a report field
            // bound to it would find nothing.
            string[] missing = FieldListNames.Split(' ').Where(n => !rows[0].ContainsKey(n)).ToArray();
            Assert.Empty(missing);
            // Totals and CIF values are joined onto each item row, so the same 2478 appears on all
            // three.
            Assert.Equal(new object[] { 2478.0, 2478.0, 2478.0 }, rows.Select(r => r["Total_Sell_Price"]));
            Assert.Equal("PO-24017", rows[2]["PO_Number"]);
        }

        [Fact]
        public void MissingEmptyOrItemlessSifGivesFalseAndNoDatabase()
        {
            // A good database is made first so the test can show the failing calls leave it as the
            // one clsFile reports.
            string db = CreateExample();
            // GetTempFileName creates the file, so this one exists but is empty.
            string empty = Path.GetTempFileName();
            string itemless = Path.GetTempFileName();
            File.WriteAllText(itemless, "Company_Name=No items\r\nPO_Number=1\r\n");
            try
            {
                string[] before = TempDatabases();
                // Four failing inputs: a path that does not exist, an empty file, a file with
                // header lines but no items, and null.
                foreach (string sif in new[] { Path.Combine(Path.GetTempPath(), "no-such.sif"), empty, itemless, null })
                    Assert.False(new clsMain().CreateSifDatabase("PSwin4.ini", sif));
                // No SifData_* file may be added by any failing call.
                Assert.Equal(before, TempDatabases());
                // The earlier path is still reported, so Dispose still removes that database.
                Assert.Equal(db, new clsFile().MDBPath());
            }
            finally
            {
                File.Delete(empty);
                File.Delete(itemless);
            }
        }
    }
}
