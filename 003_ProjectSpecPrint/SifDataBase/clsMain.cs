using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using Mono.Data.Sqlite;

namespace SifDataBase
{
    /// <summary>
    /// Builds the SIF database that the reports read (AppDataSource.RecordSource joins its four
    /// tables by SIF_ID) from a SIF file: one CODE=value pair a line, each line item starting at
    /// its PN= line. Codes are matched without case; lines without a code are skipped.
    ///
    ///   SIF code           column
    ///   -- the header: the lines before the first PN= --
    ///   a column's name    that column of SifHeaders or CIFMaster (Company_Name=, PO_Number=,
    ///                      Ship_City=, Additional_Charges=, ...)
    ///   -- a line item: from its PN= to the next PN= --
    ///   PN  Part_Number            PD  Part_Description        MC  Manufacturer_Code
    ///   EC  Enterprise_Code        ED  Enterprise_Description  GC  Generic_Code
    ///   QT  Quantity               PL  List_Price (a unit)     PZ  Price_Zone
    ///   S%  Sell_Percent           P%  Purchase_Percent        (percent off List_Price)
    ///   WT  Weight (a unit)        VO  Volume (a unit)
    ///   TG  Tag_1 .. Tag_5, one TG line each, in order
    ///   NT  SIF_Note, one line of it per NT line
    ///   ON  starts an option: its code; OD, GD and OP after it: its description, group and
    ///       list price (Option_Code, Option_Description, Option_Group, Option_List_Price hold
    ///       one line per option)
    ///   a column's name    that column of SifMaster (Special_Number=, Carton=, ...)
    ///
    /// Derived columns (empty when an input is empty; money and percents rounded to cents):
    ///   SifMaster  Line_Number = Record_Number = 1, 2, ... in file order
    ///              Sell_Price = List_Price x (100 - Sell_Percent) / 100, Purchase_Price likewise
    ///              Customer_Discount = List_Price - Sell_Price; Margin_Dollars = Sell_Price -
    ///              Purchase_Price; Margin_Percent = Margin_Dollars / Sell_Price x 100
    ///              Extended_X = X x Quantity (List, Sell and Purchase_Price, Customer_Discount,
    ///              Margin_Dollars, Weight, Volume); Option_List_Price_SUM = sum of the options'
    ///              prices; Option_Code_and_Description = "code description" lines; the
    ///              _Horizontal columns = codes or descriptions on one line, ", " between
    ///   SifHeaders SIF_Name, File_Title (name without / with extension), File_Path (as given),
    ///              Saved_Date, Saved_Time (the file's last write time)
    ///   CIFMaster  Ship_/Sold_City_State_Zip = "City, State Zip"
    ///   sifTotal   Total_List/Sell/Purchase_Price, Total_Weight, Total_Volume = sums of the
    ///              Extended_ columns; Total_Margin = sell - purchase; Total_Sell_Discount = list -
    ///              sell; Total_Additional_Charges = Additional_Charges (0 when not given) and
    ///              Total_Sell/Purchase_Order_Price = sell/purchase + it; Total_Sell_Percent and
    ///              Total_Purchase_Percent = percent off Total_List_Price, Total_Margin_Percent =
    ///              of Total_Sell_Price; Total_Options = number of options, Total_Option_Descr =
    ///              each different option's "code description" line, Total_Option_ListPrice =
    ///              sum of Option_List_Price_SUM x Quantity
    /// </summary>
    public class clsMain
    {
        private const string NL = "\r\n";
        private const int SifId = 1;

        private static readonly Dictionary<string, string> ItemCodes = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            { "PN", "Part_Number" }, { "PD", "Part_Description" }, { "MC", "Manufacturer_Code" },
            { "EC", "Enterprise_Code" }, { "ED", "Enterprise_Description" }, { "GC", "Generic_Code" },
            { "QT", "Quantity" }, { "PL", "List_Price" }, { "PZ", "Price_Zone" },
            { "S%", "Sell_Percent" }, { "P%", "Purchase_Percent" }, { "WT", "Weight" }, { "VO", "Volume" }
        };

        /// <summary>
        /// Each table: name, key and integer columns (SQL), text columns, number (DOUBLE) columns.
        /// </summary>
        private static readonly string[][] Schema =
        {
            new[] { "SifHeaders", "SIF_ID INTEGER PRIMARY KEY",
                "SIF_Name File_Path File_Title Saved_Date Saved_Time Company_Name", "" },
            new[] { "SifMaster", "ID INTEGER PRIMARY KEY AUTOINCREMENT, SIF_ID INTEGER, Line_Number INTEGER, Record_Number INTEGER",
                "Part_Number Part_Description Manufacturer_Code Enterprise_Code Enterprise_Description Generic_Code " +
                "Expanded_Description Extended_Description Taxable Table_of_Contents Part_Classification Model_Description KeyNumber " +
                "Special_Number Report_Note SIF_Note CompletePicPath ImageFile TypePath LockedListPrice Carton " +
                "Tag_1 Tag_2 Tag_3 Tag_4 Tag_5 Option_Code Option_Description Option_Code_and_Description Option_Code_Horizontal " +
                "Option_Description_Horizontal Option_Group Option_List_Price Option_Note Option_Note_Description Price_Zone",
                "Quantity Volume Extended_Volume Weight Extended_Weight Option_List_Price_SUM List_Price Extended_List_Price " +
                "Sell_Percent Sell_Price Extended_Sell_Price Customer_Discount Extended_Customer_Discount Margin_Dollars " +
                "Extended_Margin_Dollars Margin_Percent Purchase_Percent Purchase_Price Extended_Purchase_Price" },
            new[] { "sifTotal", "SIF_ID INTEGER PRIMARY KEY, Total_Options INTEGER",
                "Total_Option_Descr",
                "Total_List_Price Total_Sell_Price Total_Purchase_Price Total_Margin Total_Sell_Discount Total_Additional_Charges " +
                "Total_Sell_Order_Price Total_Purchase_Order_Price Total_Option_ListPrice Total_Sell_Percent Total_Purchase_Percent " +
                "Total_Margin_Percent Total_Weight Total_Volume" },
            new[] { "CIFMaster", "CIF_ID INTEGER PRIMARY KEY, SIF_ID INTEGER",
                "Authorized_By Comments Shipping_Notes Sales_Name Sales_Number Service_Name Service_Number " +
                "Customer_PO Contract_Number Contract_Revision_Number PO_Number PO_Type Order_Type Bill_Type " +
                "Ship_Code Ship_Company Ship_Name Ship_Address Ship_City Ship_State Ship_Zip Ship_Country Ship_Phone Ship_Fax " +
                "Ship_City_State_Zip Ship_Date Install_Date Sold_Code Sold_Company Sold_ContactName Sold_ContactPhone " +
                "Sold_Address Sold_City Sold_State Sold_Zip Sold_Country Sold_Fax Sold_City_State_Zip Add_Charge_Selections",
                "Additional_Charges" }
        };

        /// <summary>
        /// Per table: each column a SIF line may fill, and whether it holds a number.
        /// </summary>
        private static readonly Dictionary<string, Dictionary<string, bool>> Columns = Schema.ToDictionary(t => t[0], t =>
        {
            var cols = new Dictionary<string, bool>(StringComparer.OrdinalIgnoreCase);
            foreach (string c in Names(t[2])) cols[c] = false;
            foreach (string c in Names(t[3])) cols[c] = true;
            return cols;
        });

        private class Row : Dictionary<string, object>
        {
            public Row() : base(StringComparer.OrdinalIgnoreCase) { }
        }

        private class Item
        {
            public Row Values = new Row();
            public List<string> Tags = new List<string>();
            public List<string> Notes = new List<string>();
            public List<string[]> Options = new List<string[]>();   // code, description, group, price
        }

        /// <summary>
        /// Writes a new database file in the temp folder and makes it, and sifPath, the ones
        /// clsFile names. It returns false, writing nothing, when the SIF file is missing,
        /// unreadable or has no line item. iniPath is not needed: everything comes from the SIF.
        /// </summary>
        public bool CreateSifDatabase(string iniPath, string sifPath)
        {
            string mdbPath = Path.Combine(Path.GetTempPath(), "SifData_" + Guid.NewGuid().ToString("N") + ".db");
            string partPath = mdbPath + ".part";
            try
            {
                Row header = new Row(), cif = new Row();
                List<Item> items = Parse(ReadLines(sifPath), header, cif);
                if (items.Count == 0)
                    return false;

                header["SIF_ID"] = SifId;
                header["SIF_Name"] = Path.GetFileNameWithoutExtension(sifPath);
                header["File_Title"] = Path.GetFileName(sifPath);
                header["File_Path"] = sifPath;
                DateTime saved = File.GetLastWriteTime(sifPath);
                header["Saved_Date"] = saved.ToShortDateString();
                header["Saved_Time"] = saved.ToShortTimeString();

                cif["CIF_ID"] = SifId;
                cif["SIF_ID"] = SifId;
                SetCityStateZip(cif, "Ship_");
                SetCityStateZip(cif, "Sold_");

                for (int i = 0; i < items.Count; i++)
                    Derive(items[i], i + 1);

                Write(partPath, header, cif, Totals(items, Num(cif, "Additional_Charges") ?? 0), items);
                File.Move(partPath, mdbPath);
                clsFile.SetActive(mdbPath, sifPath);
                return true;
            }
            catch (Exception)
            {
                try
                {
                    File.Delete(partPath);
                    File.Delete(partPath + "-journal");
                }
                catch (Exception) { }
                return false;
            }
        }

        /// <summary>
        /// UTF-8 when the bytes are UTF-8, else Latin-1 (a Windows program's ANSI file).
        /// </summary>
        private static string[] ReadLines(string path)
        {
            byte[] bytes = File.ReadAllBytes(path);
            string text;
            try
            {
                text = new UTF8Encoding(false, true).GetString(bytes);
            }
            catch (DecoderFallbackException)
            {
                text = Encoding.GetEncoding(28591).GetString(bytes);
            }
            return text.TrimStart('\uFEFF').Split(new[] { "\r\n", "\n", "\r" }, StringSplitOptions.None);
        }

        private static List<Item> Parse(string[] lines, Row header, Row cif)
        {
            List<Item> items = new List<Item>();
            Item item = null;
            foreach (string line in lines)
            {
                int eq = line.IndexOf('=');
                if (eq <= 0)
                    continue;
                string code = line.Substring(0, eq).Trim().ToUpperInvariant();
                string value = line.Substring(eq + 1).Trim();
                if (code == "PN")
                {
                    item = new Item();
                    items.Add(item);
                }
                if (item == null)
                {
                    if (!Put(header, "SifHeaders", code, value))
                        Put(cif, "CIFMaster", code, value);
                    continue;
                }
                switch (code)
                {
                    case "TG": item.Tags.Add(value); break;
                    case "NT": item.Notes.Add(value); break;
                    case "ON": item.Options.Add(new[] { value, "", "", "" }); break;
                    case "OD": LastOption(item)[1] = value; break;
                    case "GD": LastOption(item)[2] = value; break;
                    case "OP": LastOption(item)[3] = value; break;
                    default:
                        string column;
                        Put(item.Values, "SifMaster", ItemCodes.TryGetValue(code, out column) ? column : code, value);
                        break;
                }
            }
            return items;
        }

        private static string[] LastOption(Item item)
        {
            if (item.Options.Count == 0)
                item.Options.Add(new[] { "", "", "", "" });
            return item.Options[item.Options.Count - 1];
        }

        /// <summary>
        /// Stores value when column is one of table's; a number column keeps the parsed number.
        /// </summary>
        private static bool Put(Row row, string table, string column, string value)
        {
            bool isNumber;
            if (!Columns[table].TryGetValue(column, out isNumber))
                return false;
            row[column] = isNumber ? (object)Num(value) : value;
            return true;
        }

        private static void Derive(Item item, int number)
        {
            Row r = item.Values;
            r["SIF_ID"] = SifId;
            r["Line_Number"] = number;
            r["Record_Number"] = number;
            for (int t = 0; t < item.Tags.Count && t < 5; t++)
                r["Tag_" + (t + 1)] = item.Tags[t];
            if (item.Notes.Count > 0)
                r["SIF_Note"] = string.Join(NL, item.Notes);

            List<string[]> o = item.Options;
            if (o.Count > 0)
            {
                r["Option_Code"] = Join(o.Select(x => x[0]), NL);
                r["Option_Description"] = Join(o.Select(x => x[1]), NL);
                r["Option_Code_and_Description"] = Join(o.Select(x => (x[0] + " " + x[1]).Trim()), NL);
                r["Option_Code_Horizontal"] = Join(o.Select(x => x[0]), ", ");
                r["Option_Description_Horizontal"] = Join(o.Select(x => x[1]), ", ");
                r["Option_Group"] = Join(o.Select(x => x[2]), NL);
                r["Option_List_Price"] = Join(o.Select(x => x[3]), NL);
                r["Option_List_Price_SUM"] = Sum(o.Select(x => Num(x[3])));
            }

            double? qty = Num(r, "Quantity"), list = Num(r, "List_Price");
            double? sell = Round(list * (100 - Num(r, "Sell_Percent")) / 100);
            double? purchase = Round(list * (100 - Num(r, "Purchase_Percent")) / 100);
            r["Sell_Price"] = sell;
            r["Purchase_Price"] = purchase;
            r["Customer_Discount"] = Round(list - sell);
            r["Margin_Dollars"] = Round(sell - purchase);
            r["Margin_Percent"] = Percent(sell - purchase, sell);
            foreach (string unit in new[] { "List_Price", "Sell_Price", "Purchase_Price", "Customer_Discount", "Margin_Dollars", "Weight", "Volume" })
                r["Extended_" + unit] = Round(Num(r, unit) * qty);
        }

        private static Row Totals(List<Item> items, double charges)
        {
            double? list = Total(items, "Extended_List_Price"), sell = Total(items, "Extended_Sell_Price");
            double? purchase = Total(items, "Extended_Purchase_Price");
            Row t = new Row();
            t["SIF_ID"] = SifId;
            t["Total_List_Price"] = list;
            t["Total_Sell_Price"] = sell;
            t["Total_Purchase_Price"] = purchase;
            t["Total_Margin"] = Round(sell - purchase);
            t["Total_Sell_Discount"] = Round(list - sell);
            t["Total_Additional_Charges"] = charges;
            t["Total_Sell_Order_Price"] = Round(sell + charges);
            t["Total_Purchase_Order_Price"] = Round(purchase + charges);
            t["Total_Sell_Percent"] = Percent(list - sell, list);
            t["Total_Purchase_Percent"] = Percent(list - purchase, list);
            t["Total_Margin_Percent"] = Percent(sell - purchase, sell);
            t["Total_Weight"] = Total(items, "Extended_Weight");
            t["Total_Volume"] = Total(items, "Extended_Volume");
            t["Total_Options"] = items.Sum(i => i.Options.Count);
            t["Total_Option_Descr"] = Join(items.SelectMany(i => i.Options).Select(x => (x[0] + " " + x[1]).Trim()).Distinct(), NL);
            t["Total_Option_ListPrice"] = Round(Sum(items.Select(i => Num(i.Values, "Option_List_Price_SUM") * Num(i.Values, "Quantity"))));
            return t;
        }

        private static void SetCityStateZip(Row cif, string prefix)
        {
            string city = Text(cif, prefix + "City");
            string stateZip = (Text(cif, prefix + "State") + " " + Text(cif, prefix + "Zip")).Trim();
            string all = city != "" && stateZip != "" ? city + ", " + stateZip : city + stateZip;
            if (all != "")
                cif[prefix + "City_State_Zip"] = all;
        }

        private static void Write(string path, Row header, Row cif, Row total, List<Item> items)
        {
            using (SqliteConnection conn = new SqliteConnection("Data Source=" + path))
            {
                conn.Open();
                using (SqliteTransaction tx = conn.BeginTransaction())
                {
                    foreach (string[] t in Schema)
                    {
                        string cols = string.Join("", Names(t[2]).Select(c => ", [" + c + "] TEXT"))
                            + string.Join("", Names(t[3]).Select(c => ", [" + c + "] DOUBLE"));
                        Execute(conn, "CREATE TABLE [" + t[0] + "] (" + t[1] + cols + ")", new List<object>());
                    }
                    Insert(conn, "SifHeaders", header);
                    Insert(conn, "CIFMaster", cif);
                    Insert(conn, "sifTotal", total);
                    foreach (Item item in items)
                        Insert(conn, "SifMaster", item.Values);
                    tx.Commit();
                }
            }
        }

        private static void Insert(SqliteConnection conn, string table, Row row)
        {
            List<string> names = row.Keys.ToList();
            Execute(conn, string.Format("INSERT INTO [{0}] ([{1}]) VALUES ({2})", table, string.Join("], [", names),
                string.Join(", ", names.Select((n, i) => "@p" + i))), names.Select(n => row[n]).ToList());
        }

        /// <summary>
        /// Runs sql with values as its parameters @p0, @p1, ...
        /// </summary>
        private static void Execute(SqliteConnection conn, string sql, List<object> values)
        {
            using (SqliteCommand cmd = conn.CreateCommand())
            {
                cmd.CommandText = sql;
                for (int i = 0; i < values.Count; i++)
                    cmd.Parameters.Add(new SqliteParameter("@p" + i, values[i] ?? DBNull.Value));
                cmd.ExecuteNonQuery();
            }
        }

        private static IEnumerable<string> Names(string list)
        {
            return list.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
        }

        private static string Text(Row row, string column)
        {
            object v;
            return row.TryGetValue(column, out v) && v != null ? v.ToString() : "";
        }

        private static double? Num(Row row, string column)
        {
            object v;
            return row.TryGetValue(column, out v) ? v as double? : null;
        }

        /// <summary>
        /// The number in text ("1,250.00", "$850", "40%"), or null.
        /// </summary>
        private static double? Num(string text)
        {
            double d;
            return double.TryParse(text.Trim().Trim('$', '%'), NumberStyles.Float | NumberStyles.AllowThousands,
                CultureInfo.InvariantCulture, out d) ? d : (double?)null;
        }

        private static double? Round(double? value)
        {
            // in decimal, so a half cent (264.775, held in a double as 264.77499…) rounds away from zero
            return value.HasValue ? (double)Math.Round((decimal)value.Value, 2, MidpointRounding.AwayFromZero) : (double?)null;
        }

        private static double? Percent(double? part, double? whole)
        {
            return whole.GetValueOrDefault() == 0 ? null : Round(part / whole * 100);
        }

        /// <summary>
        /// The sum of the values given, or null when none is.
        /// </summary>
        private static double? Sum(IEnumerable<double?> values)
        {
            List<double> given = values.Where(v => v.HasValue).Select(v => v.Value).ToList();
            return given.Count == 0 ? (double?)null : given.Sum();
        }

        private static double? Total(List<Item> items, string column)
        {
            return Round(Sum(items.Select(i => Num(i.Values, column))));
        }

        /// <summary>
        /// The parts joined by sep, or null when all are empty.
        /// </summary>
        private static string Join(IEnumerable<string> parts, string sep)
        {
            List<string> list = parts.ToList();
            return list.All(p => p == "") ? null : string.Join(sep, list);
        }
    }
}
