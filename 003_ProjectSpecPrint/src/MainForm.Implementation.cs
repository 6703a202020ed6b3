/*
 * Loads an XML template of C1 reports into the report list, keeps that list linked, named and
 * saved, and drives the preview render and status bar. Opening a file goes through
 * DiscardChangesOK, then OpenFileInternal, which loads each named report, points it at the
 * application's connection and record source, and lets FinishLoading link subreports; after that
 * AddRecentFile updates the most-recently-used list. The methods share state on the form: _dirty
 * marks unsaved edits, _recentFiles backs the ribbon menu and is saved to settings,
 * TemplateFileName is the current file, and _recentReport remembers which report to select.
 * UpdateFields sorts a report's data source field names into category list boxes, and ClearListBox
 * empties the same boxes.
 */
#region Using directives

using System;
using System.IO;
using System.Xml;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;
using System.Resources;
using System.ComponentModel;
using System.Drawing.Design;
using C1.C1Report;
using C1.Win.C1ReportDesigner;
using C1.Win.C1Ribbon;
using System.Collections.Generic;
#endregion

namespace ProjectSpecPrint
{
    /// <summary>
    /// This class encapsulates the application.
    /// </summary>
    public partial class MainForm : C1RibbonForm
    {
        #region Implementation

        /// <summary>
        /// Empties the same field category list boxes that UpdateFields fills, so no field names
        /// from an earlier report remain.
        /// </summary>
        private void ClearListBox()
        {
            lstDetailPart.Items.Clear();
            lstDetailShipping.Items.Clear();
            lstDetailOptions.Items.Clear();
            lstDetailTagging.Items.Clear();
            lstDetailSpecial.Items.Clear();
            lstDetailMiscellaneous.Items.Clear();
            lstProjectInfo.Items.Clear();
            lstSalesInfo.Items.Clear();
            lstPurchaseOrder.Items.Clear();
            lstShippingInfo.Items.Clear();
            lstDates.Items.Clear();
            lstPurchaseInfo.Items.Clear();
            lstAdditionalCharge.Items.Clear();
            lstPriceList.Items.Clear();
            lstZone.Items.Clear();
            lstMargin.Items.Clear();
            lstCustomerSell.Items.Clear();
            lstDealerPurchase.Items.Clear();
            lstTotalPrice.Items.Clear();
            lstTotalMiscellaneous.Items.Clear();
            lstTotalOption.Items.Clear();
            lstTotalPercentage.Items.Clear();
        }

        /// <summary>
        /// Asks the report's data source for its field names and puts each name into the first
        /// category list box whose fixed set of names contains it. Names are compared exactly and
        /// case-sensitively, and each match ends with continue, so a name lands in at most one box.
        /// For example, "Price_Zone" goes only to lstZone. A name that matches no category goes to
        /// lstAdditionalCharge unless it is one of the excluded key or internal names.
        /// </summary>
        private void UpdateFields(C1Report report)
        {
            // A null report leaves every list box as it was.
            if (report != null)
            {
                // Any exception while reading or sorting the names is reported with a message box
                // instead of being thrown to the caller.
                try
                {
                    string[] fieldNames = report.DataSource.GetDBFieldList(true);
                    // If the data source gives no list, the boxes are neither cleared nor
                    // refilled.
                    if (fieldNames != null)
                    {
                        // Each box's redraw is suspended while it is cleared and refilled, and
                        // EndUpdate after the loop resumes it, so the boxes repaint once instead
                        // of once per item.
                        lstDetailPart.BeginUpdate();
                        lstDetailShipping.BeginUpdate();
                        lstDetailOptions.BeginUpdate();
                        lstDetailTagging.BeginUpdate();
                        lstDetailSpecial.BeginUpdate();
                        lstDetailMiscellaneous.BeginUpdate();
                        lstDetailPart.Items.Clear();
                        lstDetailShipping.Items.Clear();
                        lstDetailOptions.Items.Clear();
                        lstDetailTagging.Items.Clear();
                        lstDetailSpecial.Items.Clear();
                        lstDetailMiscellaneous.Items.Clear();

                        lstProjectInfo.BeginUpdate();
                        lstProjectInfo.Items.Clear();

                        lstSalesInfo.BeginUpdate();
                        lstPurchaseOrder.BeginUpdate();
                        lstShippingInfo.BeginUpdate();
                        lstDates.BeginUpdate();
                        lstPurchaseInfo.BeginUpdate();
                        lstAdditionalCharge.BeginUpdate();
                        lstSalesInfo.Items.Clear();
                        lstPurchaseOrder.Items.Clear();
                        lstShippingInfo.Items.Clear();
                        lstDates.Items.Clear();
                        lstPurchaseInfo.Items.Clear();
                        lstAdditionalCharge.Items.Clear();

                        lstPriceList.BeginUpdate();
                        lstZone.BeginUpdate();
                        lstMargin.BeginUpdate();
                        lstDealerPurchase.BeginUpdate();
                        lstCustomerSell.BeginUpdate();
                        lstPriceList.Items.Clear();
                        lstZone.Items.Clear();
                        lstMargin.Items.Clear();
                        lstCustomerSell.Items.Clear();
                        lstDealerPurchase.Items.Clear();

                        lstTotalPrice.BeginUpdate();
                        lstTotalPrice.Items.Clear();

                        lstTotalMiscellaneous.BeginUpdate();
                        lstTotalMiscellaneous.Items.Clear();

                        lstTotalOption.BeginUpdate();
                        lstTotalOption.Items.Clear();

                        lstTotalPercentage.BeginUpdate();
                        lstTotalPercentage.Items.Clear();

                        // The checks below run in order and the first match wins, so moving a
                        // block changes which box a name that appears in two sets ends up in.
                        foreach (string fieldName in fieldNames)
                        {
                            #region Detail Category
                            // Detail category: general descriptive fields go to the miscellaneous
                            // box.
                            if (fieldName == "Expanded_Description" || fieldName == "Extended_Description" || fieldName == "Taxable" ||
                                fieldName == "Table_of_Contents" || fieldName == "Part_Classification" || fieldName == "Model_Description" ||
                                fieldName == "KeyNumber")
                            {
                                lstDetailMiscellaneous.Items.Add(fieldName);
                                continue;
                            }
                            // Image and note fields go to the special box; "ImageFile" and
                            // "CompletePicPath" are caught here, before the catch-all exclusion
                            // list below.
                            if (fieldName == "Special_Number" || fieldName == "Report_Note" || fieldName == "SIF_Note" ||
                                fieldName == "CompletePicPath" || fieldName == "ImageFile")
                            {
                                lstDetailSpecial.Items.Add(fieldName);
                                continue;
                            }
                            if (fieldName == "Volume" || fieldName == "Extended_Volume" || fieldName == "Weight" ||
                                fieldName == "Extended_Weight" || fieldName == "Carton")
                            {
                                lstDetailShipping.Items.Add(fieldName);
                                continue;
                            }
                            if (fieldName == "Tag_1" || fieldName == "Tag_2" || fieldName == "Tag_3" ||
                                fieldName == "Tag_4" || fieldName == "Tag_5")
                            {
                                lstDetailTagging.Items.Add(fieldName);
                                continue;
                            }
                            if (fieldName == "Option_Code" || fieldName == "Option_Description" || fieldName == "Option_Code_and_Description" ||
                                fieldName == "Option_Code_Horizontal" || fieldName == "Option_Description_Horizontal" || fieldName == "Option_Group" ||
                                fieldName == "Option_List_Price" || fieldName == "Option_List_Price_SUM" || fieldName == "Option_Note" ||
                                fieldName == "Option_Note_Description")
                            {
                                lstDetailOptions.Items.Add(fieldName);
                                continue;
                            }
                            if (fieldName == "Part_Number" || fieldName == "Part_Description" || fieldName == "Manufacturer_Code" ||
                                fieldName == "Enterprise_Code" || fieldName == "Enterprise_Description" || fieldName == "Generic_Code" ||
                                fieldName == "Quantity" || fieldName == "Record_Number")
                            {
                                lstDetailPart.Items.Add(fieldName);
                                continue;
                            }
                            #endregion

                            #region Price Category
                            // Price category: list price, zone, customer sell, margin and dealer
                            // purchase fields each have their own box.
                            if (fieldName == "Extended_List_Price" || fieldName == "List_Price")
                            {
                                lstPriceList.Items.Add(fieldName);
                                continue;
                            }
                            if (fieldName == "Price_Zone")
                            {
                                lstZone.Items.Add(fieldName);
                                continue;
                            }
                            if (fieldName == "Sell_Percent" || fieldName == "Sell_Price" || fieldName == "Extended_Sell_Price" ||
                                fieldName == "Customer_Discount" || fieldName == "Extended_Customer_Discount")
                            {
                                lstCustomerSell.Items.Add(fieldName);
                                continue;
                            }
                            if (fieldName == "Extended_Margin_Dollars" || fieldName == "Margin_Dollars" || fieldName == "Margin_Percent")
                            {
                                lstMargin.Items.Add(fieldName);
                                continue;
                            }
                            if (fieldName == "Purchase_Percent" || fieldName == "Extended_Purchase_Price" || fieldName == "Purchase_Price")
                            {
                                lstDealerPurchase.Items.Add(fieldName);
                                continue;
                            }
                            #endregion

                            #region Totals Category
                            // Totals category: option, percentage, weight/volume and price totals
                            // go to separate boxes.
                            if (fieldName == "Total_Option_Descr" || fieldName == "Total_Options")
                            {
                                lstTotalOption.Items.Add(fieldName);
                                continue;
                            }
                            if (fieldName == "Total_Sell_Percent" || fieldName == "Total_Purchase_Percent" || fieldName == "Total_Margin_Percent")
                            {
                                lstTotalPercentage.Items.Add(fieldName);
                                continue;
                            }
                            if (fieldName == "Total_Weight" || fieldName == "Total_Volume")
                            {
                                lstTotalMiscellaneous.Items.Add(fieldName);
                                continue;
                            }
                            if (fieldName == "Total_List_Price" || fieldName == "Total_Sell_Price" || fieldName == "Total_Purchase_Price" ||
                                fieldName == "Total_Margin" || fieldName == "Total_Sell_Discount" || fieldName == "Total_Additional_Charges" ||
                                fieldName == "Total_Sell_Order_Price" || fieldName == "Total_Purchase_Order_Price" || fieldName == "Total_Option_ListPrice")
                            {
                                lstTotalPrice.Items.Add(fieldName);
                                continue;
                            }
                            #endregion

                            #region Project Information Category
                            // Project-level header fields of the file.
                            if (fieldName == "Company_Name" || fieldName == "File_Path" || fieldName == "File_Title" || fieldName == "Comments" ||
                                fieldName == "Shipping_Notes" || fieldName == "SIF_Name" || fieldName == "Saved_Date" || 
                                fieldName == "Saved_Time" || fieldName == "Authorized_By")
                            {
                                lstProjectInfo.Items.Add(fieldName);
                                continue;
                            }
                            #endregion

                            #region Sales Information Category
                            if (fieldName == "Sales_Name" || fieldName == "Sales_Number" || fieldName == "Service_Name" || fieldName == "Service_Number")
                            {
                                lstSalesInfo.Items.Add(fieldName);
                                continue;
                            }
                            #endregion

                            #region Purchase Order Information Category
                            if (fieldName == "Customer_PO" || fieldName == "Contract_Number" || fieldName == "Contract_Revision_Number" ||
                                fieldName == "PO_Number" || fieldName == "PO_Type" || fieldName == "Order_Type" || fieldName == "Bill_Type")
                            {
                                lstPurchaseOrder.Items.Add(fieldName);
                                continue;
                            }
                            #endregion

                            #region Shipping Information Category
                            if (fieldName == "Ship_Address" || fieldName == "Ship_City" || fieldName == "Ship_Code" || fieldName == "Ship_Company" ||
                                fieldName == "Ship_Country" || fieldName == "Ship_Fax" || fieldName == "Ship_Name" || fieldName == "Ship_Phone" ||
                                fieldName == "Ship_State" || fieldName == "Ship_Zip" || fieldName == "Ship_City_State_Zip")
                            {
                                lstShippingInfo.Items.Add(fieldName);
                                continue;
                            }
                            #endregion

                            #region Dates Category
                            if (fieldName == "Ship_Date" || fieldName == "Install_Date")
                            {
                                lstDates.Items.Add(fieldName);
                                continue;
                            }
                            #endregion

                            #region Purchase Information Category 
                            // "Sold_" fields go to the purchase information box, separate from the
                            // "Ship_" fields above.
                            if (fieldName == "Sold_Address" || fieldName == "Sold_City" || fieldName == "Sold_Code" || fieldName == "Sold_Company" ||
                                fieldName == "Sold_ContactName" || fieldName == "Sold_ContactPhone" || fieldName == "Sold_Country" || fieldName == "Sold_Fax" ||
                                fieldName == "Sold_State" || fieldName == "Sold_Zip" || fieldName == "Sold_City_State_Zip")
                            {
                                lstPurchaseInfo.Items.Add(fieldName);
                                continue;
                            }
                            #endregion

                            // Fallback for names that no category claimed: identifiers and
                            // internal columns are left out, and every other name is offered as an
                            // additional charge field.
                            if (fieldName != "[CIFMaster.SIF_ID]" && fieldName != "CIF_ID" && fieldName != "[SifMaster.SIF_ID]" &&
                                fieldName != "[SifHeaders.SIF_ID]" && fieldName != "ImageFile" && fieldName != "TypePath" &&
                                fieldName != "LockedListPrice" && fieldName != "CompletePicPath" && fieldName != "ID" &&
                                fieldName != "[sifTotal.SIF_ID]" && fieldName != "Add_Charge_Selections" && fieldName != "Line_Number")
                            {
                                lstAdditionalCharge.Items.Add(fieldName);
                            }
                        }
                        // Resumes painting for all the boxes suspended before the loop.
                        lstDetailPart.EndUpdate();
                        lstDetailShipping.EndUpdate();
                        lstDetailOptions.EndUpdate();
                        lstDetailTagging.EndUpdate();
                        lstDetailSpecial.EndUpdate();
                        lstDetailMiscellaneous.EndUpdate();
                        lstProjectInfo.EndUpdate();
                        lstSalesInfo.EndUpdate();
                        lstPurchaseOrder.EndUpdate();
                        lstShippingInfo.EndUpdate();
                        lstDates.EndUpdate();
                        lstPurchaseInfo.EndUpdate();
                        lstAdditionalCharge.EndUpdate();
                        lstPriceList.EndUpdate();
                        lstZone.EndUpdate();
                        lstMargin.EndUpdate();
                        lstCustomerSell.EndUpdate();
                        lstDealerPurchase.EndUpdate();
                        lstTotalPrice.EndUpdate();
                        lstTotalPercentage.EndUpdate();
                        lstTotalOption.EndUpdate();
                        lstTotalMiscellaneous.EndUpdate();
                    }
                }
                catch
                {
                    // Reached for any exception inside the try, including one thrown by
                    // GetDBFieldList.
                    ProjectSpecPrint.Util.AppUtils.MsgBox("Update fields failed", "SpecPrint - Update Fields");
                }
            }
        }

        /// <summary>
        /// Rebuilds the recent-file entries in the application menu's right pane from _recentFiles.
        /// Items from index 2 on are removed and disposed, then one list item per file is appended
        /// with the full path in Tag and a click handler. Entries with index below
        /// cMaxHistoryMenuSize get a numbered access key, for example index 0 becomes "&amp;1
        /// name.xml". Later entries are indented without a number. Only the file name is shown, not
        /// the folder.
        /// </summary>
        private void UpdateRecentFiles()
        {
            // remove all but first two items
            for (int i = ramMain.RightPaneItems.Count - 1; i > 1; i--)
            {
                // The loop walks backwards so RemoveAt does not shift items that have not been
                // visited yet; it stops at index 2, which keeps the first two pane items.
                RibbonItem item = ramMain.RightPaneItems[i];
                ramMain.RightPaneItems.RemoveAt(i);
                // Removed ribbon items are disposed because nothing refers to them any more.
                item.Dispose();
            }

            // add recent files
            for (int i = 0; i < _recentFiles.Count; i++)
            {
                // _recentFiles holds objects, so each entry is cast back to its path string.
                string path = (string)_recentFiles[i];
                RibbonListItem item = new RibbonListItem();
                item.Click += new EventHandler(RecentFileClick);
                // RecentFileClick reads this Tag to learn which file to open.
                item.Tag = path;
                RibbonButton button = new RibbonButton();
                if (i < cMaxHistoryMenuSize)
                {
                    button.Text = string.Format("&{0}  {1}", i + 1, Path.GetFileName(path));
                }
                else
                {
                    button.Text = string.Format("   {0}", Path.GetFileName(path));
                }
                item.Items.Add(button);
                ramMain.RightPaneItems.Add(item);
            }
        }

        /// <summary>
        /// Loads the saved recent-file list, drops entries through AppSettings.removeBadFiles, and
        /// writes the list back only when AppSettings.changedList is set. The flag is then cleared
        /// so a later check does not save again. The menu is rebuilt from whatever list results.
        /// </summary>
        private void InitRecentFiles()
        {
            _recentFiles = ProjectSpecPrint.Util.AppSettings.LoadList(ProjectSpecPrint.Util.AppGlobal.recentFiles);
            if (_recentFiles != null)
            {
                _recentFiles = ProjectSpecPrint.Util.AppSettings.removeBadFiles(_recentFiles);
                if (ProjectSpecPrint.Util.AppSettings.changedList)
                {
                    ProjectSpecPrint.Util.AppSettings.SaveList(ProjectSpecPrint.Util.AppGlobal.recentFiles, _recentFiles, false);
                    ProjectSpecPrint.Util.AppSettings.changedList = false;
                }
            }

            UpdateRecentFiles();
        }

        /// <summary>
        /// Opens the file stored in the clicked item's Tag. OpenFile(string) returns false only
        /// when loading threw, and in that case it has already removed the path from the recent
        /// list, which this warning reports.
        /// </summary>
        private void RecentFileClick(object sender, System.EventArgs e)
        {
            string fileName = (string)((RibbonListItem)sender).Tag;
            if (!OpenFile(fileName))
            {
                ProjectSpecPrint.Util.AppUtils.Warn(string.Format("File '{0}' cannot be opened and has been removed from the recent file list.", fileName),
                    "ProjectSpec Print");
            }
        }

        /// <summary>
        /// Lets the user pick a template and opens it. Returns true when the user declines to
        /// discard changes, false when the dialog is cancelled or loading fails. A failed file is
        /// warned about and removed from the recent list.
        /// </summary>
        private bool OpenFile()
        {
            if (!DiscardChangesOK())
                return true;

            // OpenFileInternal names the template once it has loaded its reports
            string fileName = AppDlgs.OpenFiles("Open template File", "*.xml");

            // A null name means the file dialog was cancelled; nothing is loaded and the cursor is
            // left unchanged.
            if (fileName == null)
                return false;

            var result = true;
            Cursor = Cursors.WaitCursor;
            try
            {
                // The file is added to the recent list only after OpenFileInternal returns without
                // throwing, so a file that throws while loading never becomes the newest entry.
                OpenFileInternal(fileName);
                AddRecentFile(fileName);
            }
            catch (Exception ex)
            {
                ProjectSpecPrint.Util.AppUtils.Warn(string.Format("Cannot load '{0}' because of the following error:\r\n{1}",
                                      fileName, ex.Message), "ProjectSpec Print");
                DeleteRecentFile(fileName);
                result = false;
            }

            // The report list is shown and the cursor restored whether or not loading succeeded.
            DoShowReportList();
            Cursor = Cursors.Default;
            return result;
        }

        /// <summary>
        /// Same as OpenFile() but for a known path and without a warning; the caller decides what
        /// to tell the user when false is returned.
        /// </summary>
        private bool OpenFile(string fileName)
        {
            if (!DiscardChangesOK())
                return true;

            var result = true;
            Cursor = Cursors.WaitCursor;
            try
            {
                OpenFileInternal(fileName);
                AddRecentFile(fileName);
            }
            catch
            {
                DeleteRecentFile(fileName);
                result = false;
            }

            DoShowReportList();
            Cursor = Cursors.Default;
            return result;
        }

        /// <summary>
        /// Loads with warnings enabled.
        /// </summary>
        private void OpenFileInternal(string fileName)
        {
            OpenFileInternal(fileName, false);
        }

        /// <summary>
        /// Parses the template and replaces the report list with one ReportItem per report name
        /// that _reportRender.GetReportInfo finds. When no names are found, it warns unless quiet
        /// and returns normally, which leaves the current list and TemplateFileName as they were. A
        /// report that fails to load is warned about and skipped, and the remaining ones still
        /// load.
        /// </summary>
        private void OpenFileInternal(string fileName, bool quiet)
        {
            XmlDocument doc = new XmlDocument();
            doc.PreserveWhitespace = true;
            // With no XmlResolver, the parser does not fetch external resources referenced by the
            // template.
            doc.XmlResolver = null;
            doc.Load(fileName);

            // load data
            string[] names = _reportRender.GetReportInfo(doc);
            if (names == null)
            {
                if (!quiet)
                {
                    ProjectSpecPrint.Util.AppUtils.Warn(string.Format("Cannot find any reports in '{0}'.\r\nPlease make sure the file contains Reports and that the reports have Names.",
                                     fileName), "ProjectSpec Print");
                }
                return;
            }

            // The template name is recorded before the reports are built, as soon as the file is
            // known to contain report names.
            TemplateFileName = fileName;
            _reportList.BeginUpdate();
            _reportList.Items.Clear();
            int cntReports = names.Length;
            for (int i = 0; i < cntReports; i++)
            {
                ShowStatus(string.Format("Loading {0} of {1}: '{2}'", i + 1, cntReports, names[i]));
                // Each report gets a fresh C1Report whose connection string and record source are
                // replaced by the application's own settings, not the ones stored in the file.
                C1Report report = new C1Report();
                try
                {
                    report.Load(doc, names[i]);
                    report.DataSource.ConnectionString = DataConnect();
                    report.DataSource.RecordSource = AppDataSource.RecordSource();
                    _reportList.Items.Add(new ProjectSpecPrint.Util.ReportItem(report));
                }
                catch (Exception ex)
                {
                    string msg = string.Format("Failed to load report '{0}' because of the following error:\r\n{1}", names[i], ex.Message);
                    ProjectSpecPrint.Util.AppUtils.Warn(msg, "ProjectSpec Print");
                }
            }
            _reportList.EndUpdate();
            // FinishLoading may add subreports to the list, so _dirty is cleared after it and the
            // freshly loaded set counts as unchanged.
            FinishLoading();
            _dirty = false;

            UpdateUI();
            ShowStatus("Ready");

            // select the last used report, or the first one
            if (_reportList.Items.Count > 0)
            {
                // Reselects the report used last time by matching its name against item text or
                // subitem text; if there is no match, the first item is selected. The selected
                // name is then stored back into _recentReport.
                ListViewItem item = getListItemByName(_recentReport);
                if (item != null)
                {
                    item.Selected = true;
                }
                else
                {
                    _reportList.SelectedIndex = 0;
                }
                _recentReport = _reportList.SelectedItem.ToString();
            }
        }

        /// <summary>
        /// Returns the first list item whose text, or the text of any of its subitems, equals query
        /// exactly and case-sensitively. Returns null if none matches, including when query is
        /// null, because string.Equals(null) is false.
        /// </summary>
        private ListViewItem getListItemByName(string query)
        {
            foreach(ListViewItem lvi in _reportList.Items)
            {
                if (lvi.Text.Equals(query))
                {
                    return lvi;
                }

                foreach(var lvsi in lvi.SubItems)
                {
                    if (((ListViewItem.ListViewSubItem)lvsi).Text.Equals(query))
                    {
                        return lvi;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Links every subreport field to a report in the list with the same name, compared
        /// case-insensitively, so the field and the list share one C1Report instance. A subreport
        /// with no match is appended to the list as its own item and the scan starts over. For
        /// example, if report A uses subreport "Sub" and "Sub" is not listed, "Sub" is appended,
        /// the scan restarts, and A's field then finds and links to the new item. Afterwards the
        /// report list is refreshed and design mode is switched on.
        /// </summary>
        void FinishLoading()
        {
            // make sure that subreports are loaded
            for (int i = 0; i < _reportList.Items.Count; i++)
            {
                foreach (Field fld in ((ProjectSpecPrint.Util.ReportItem)_reportList.Items[i])._report.Fields)
                {
                    if (fld.Subreport != null)
                    {
                        bool found = false;
                        string name = fld.Subreport.ReportName;
                        foreach (ProjectSpecPrint.Util.ReportItem ri2 in _reportList.Items)
                        {
                            if (string.Compare(ri2._report.ReportName, name, true) == 0)
                            {
                                // link subreport to already defined report
                                fld.Subreport = ri2._report;
                                found = true;
                                break;
                            }
                        }
                        if (!found)
                        {
                            // add extra report to list
                            _reportList.Items.Add(new ProjectSpecPrint.Util.ReportItem(fld.Subreport));
                            // Setting i to -1 and breaking makes the outer loop's i++ restart the
                            // scan at 0, so reports visited earlier are checked again against the
                            // item just added.
                            i = -1;
                            break;
                        }
                    }
                }
            }

            // done
            UpdateReportList();
            // Goes through the ReportDesignMode setter, which does nothing if design mode is
            // already on.
            ReportDesignMode = true;
        }

        #endregion

        #region Object Model

        /// <summary>
        /// Gets a reference to the application's Ribbon control.
        /// </summary>
        [Browsable(false)]
        public C1Ribbon Ribbon
        {
            get { return rbnMain; }
        }

        /// <summary>
        /// Gets a reference to the report designer component in this main form.
        /// </summary>
        public C1ReportDesigner Designer
        {
            get { return this._designer; }
        }

        /// <summary>
        /// Gets or sets whether the report property grid should be sorted by categories.
        /// </summary>
        public bool CategorizeProperties
        {
            get
            {
                // Only CategorizedAlphabetical reads as true; any other sort mode reads as false,
                // and setting false selects Alphabetical.
                return _propGrid.PropertySort == PropertySort.CategorizedAlphabetical;
            }
            set
            {
                _propGrid.PropertySort = value ? PropertySort.CategorizedAlphabetical : PropertySort.Alphabetical;
            }
        }

        /// <summary>
        /// Gets or sets whether the application should use field wrapper objects for
        /// better integration with the PropertyGrid.
        /// </summary>
        public bool UseFieldWrappers
        {
            get
            {
                return _useFieldWrappers;
            }
            set
            {
                _useFieldWrappers = value;
            }
        }

        /// <summary>
        /// Gets or sets whether the application should sort the report list alphabetically.
        /// </summary>
        public bool SortReportList
        {
            get
            {
                // Any sort order other than None reads as true; setting true always picks
                // Ascending. PasteDataObject inserts at the mouse position only when this is off.
                return _reportList.Sorting != SortOrder.None;
            }
            set
            {
                _reportList.Sorting = value ? SortOrder.Ascending : SortOrder.None;
            }
        }

        #endregion

        #region Other Implementation

        /// <summary>
        /// Converts a zoom percentage to a slider position through _zoomSliderScale, for example
        /// 150 becomes 1.5f before the lookup. Without a scale, the slider's current value is
        /// returned unchanged.
        /// </summary>
        private int ZoomFactorToZoomSlider(int zoomFactor)
        {
            return (_zoomSliderScale != null) ? _zoomSliderScale.SliderValue(zoomFactor / 100f) : rtbZoom.Value;
        }

        /// <summary>
        /// Finds align in the jagged s_TextAlignMatrix and turns its position into alignments: the
        /// row index becomes the vertical value and the column index the horizontal value. For
        /// example, a match at [1][2] gives va = (TextVertAlign)1 and ha = (TextHorzAlign)2. Every
        /// row is scanned using the length of row 0. If align is not found, Left/Top is returned.
        /// </summary>
        private void GetAlign(FieldAlignEnum align, out TextHorzAlign ha, out TextVertAlign va)
        {
            for (int x = 0; x < s_TextAlignMatrix.Length; x++)
            {
                for (int y = 0; y < s_TextAlignMatrix[0].Length; y++)
                {
                    if (s_TextAlignMatrix[x][y] == align)
                    {
                        ha = (TextHorzAlign)y;
                        va = (TextVertAlign)x;
                        return;
                    }
                }
            }

            ha = TextHorzAlign.Left;
            va = TextVertAlign.Top;
        }

        /// <summary>
        /// Checks for report data in this application's custom clipboard format, named by
        /// _cfReport; a null data object counts as absent.
        /// </summary>
        private bool GetReportDataPresent(IDataObject data)
        {
            if (data == null)
                return false;

            return data.GetDataPresent(_cfReport.Name);
        }

        /// <summary>
        /// Packs the selected report's definition string into a DataObject under the custom report
        /// format, which PasteDataObject reads back. Returns null when no report is selected.
        /// </summary>
        private IDataObject BuildDataObject()
        {
            ProjectSpecPrint.Util.ReportItem ri = _reportList.SelectedItem;
            if (ri == null)
                return null;

            DataObject iDataObj = new DataObject(_cfReport.Name, ri._report.ReportDefinition);
            return iDataObj;
        }

        /// <summary>
        /// Refreshes which status bar items are visible without changing the status text.
        /// </summary>
        private void ShowStatus()
        {
            ShowStatus(null);
        }

        /// <summary>
        /// Sets which status bar items are visible for the current mode. In design mode, every
        /// right-pane item except the zoom, selected-report and SIF-name items and their separators
        /// is hidden. In preview mode, every item is shown, except that the render-error button and
        /// separator appear only while the button has a tooltip. A null msg keeps the current text.
        /// Refresh repaints the bar right away, so progress messages show during the load and save
        /// loops.
        /// </summary>
        private void ShowStatus(string msg)
        {
            if (this.ReportDesignMode)
            {
                foreach (RibbonItem ri in sbMain.RightPaneItems)
                {
                    if (ri.Name == "rlblZoom" || ri.Name == "rtbZoom" || ri.Name == "rlblSelectedReport" || ri.Name == "ribbonSeparator17"
                        || ri.Name == "rlblSifName" || ri.Name == "ribbonSeparator24")
                        continue;

                    ri.Visible = false;
                }

                if (msg != null)
                {
                    rlblStatusBarText.Text = msg;
                }
            }
            else
            {
                foreach (RibbonItem ri in sbMain.RightPaneItems)
                {
                    if (ri == rbtnRenderError || ri == rsepRenderError)
                    {
                        ri.Visible = !string.IsNullOrEmpty(rbtnRenderError.ToolTip);
                    }
                    else
                    {
                        ri.Visible = true;
                    }
                }

                if (msg != null)
                {
                    rlblStatusBarText.Text = msg;
                }

                UpdateUIPreviewStatusBar(true);
            }
            sbMain.Refresh();
        }

        /// <summary>
        /// Copies the designer's report into _reportRender, renders it, and shows it in the preview
        /// only when at least one page image was produced; otherwise the preview stays empty.
        /// </summary>
        private void RenderPreview()
        {
            this.Cursor = Cursors.WaitCursor;
            _preview.Document = null;
            _reportRender.CopyFrom(this._designer.Report);
            this.Cursor = Cursors.WaitCursor;
            _reportRender.Render();
            if (_reportRender.PageImages.Count > 0)
            {
                _preview.Document = _reportRender;
            }
            this.Cursor = Cursors.Default;
        }

        /// <summary>
        /// Shows the designer's current report in the preview, auto-saving first when there are
        /// unsaved edits and auto-save is on. If a render is already running, it cancels that
        /// render and returns true without starting another. A data access failure can lead to a
        /// recursive retry, and firstRender makes sure only the outermost call clears
        /// _isPreviewRendering and runs UpdateUI.
        /// </summary>
        private bool RenderPreview(bool force)
        {
            if (_dirty && _autoSave)
            {
                SaveFile(false);
            }

            bool firstRender = !_isPreviewRendering;

            _isPreviewRendering = true;
            if (firstRender)
                UpdateUI();

            try
            {
                this.Cursor = Cursors.WaitCursor;
                try
                {
                    if (_reportRender.IsBusy)
                    {
                        _reportRender.Cancel = true;
                        return true;
                    }

                    string rt = this._designer.Report.ReportDefinition;
                    _reportRender.DoEvents = this._designer.Report.DoEvents;
                    // The definition is reassigned only when its text changed, so an unchanged
                    // report keeps its current state unless force is set.
                    if (_reportRender.ReportDefinition != rt)
                    {
                        _reportRender.ReportDefinition = rt;
                    }

                    // workaround - if the data source is a parametrized sql string, always
                    // rerender to make sure we get an up-to-date data source
                    string recordSrc = _reportRender.DataSource.RecordSource;
                    if (recordSrc != null && recordSrc.ToUpper().StartsWith("PARAMETERS"))
                    {
                        force = true;
                    }

                    // Clearing the render report before reloading the definition makes the next
                    // render start from scratch.
                    if (force)
                    {
                        _reportRender.Clear();
                        _reportRender.ReportDefinition = rt;
                    }

                    // use available schema info if any
                    string conn = _reportRender.DataSource.ConnectionString;
                    if (conn != null && conn.Length > 0 && _htSchema != null && _htSchema.Contains(conn))
                    {
                        _reportRender.DataSource.ConnectionString = string.Empty;
                    }

                    // show report
                    _reportRender.DoEvents = true;
                    _preview.Document = _reportRender;
                    _preview.Focus();

                    // If the form is in design mode, it is switched back to design after the
                    // preview is assigned.
                    if (_reportDesignMode)
                        SetDesignMode(true);

                    return true;
                }
                catch (DataAccessException ex)
                {
                    // On a data source failure the user is asked whether to continue. On Yes,
                    // every listed report whose connection string equals the one that failed is
                    // given the designer report's connection string. The file is marked as changed
                    // and the render is retried without force. Any answer other than Yes returns
                    // false.
                    string msg = "Failed to open the specified data source.";
                    if (ex.InnerException != null && ex.InnerException.Message.Length > 0)
                    {
                        msg = msg + "\r\n\r\n** Error details:\r\n" + ex.InnerException.Message;
                    }
                    msg += "\r\n\r\nWould you like to edit the data source?";
                    if (Ask(msg) != DialogResult.Yes)
                        return false;

                    string connOld = _reportRender.DataSource.ConnectionString;
                    string connNew = this._designer.Report.DataSource.ConnectionString;
                    foreach (object r in _reportList.Items)
                    {
                        DataSource ds = ((ProjectSpecPrint.Util.ReportItem)r)._report.DataSource;
                        if (ds.ConnectionString == connOld)
                        {
                            ds.ConnectionString = connNew;
                        }
                    }
                    _dirty = true;
                    return RenderPreview(false);
                }
                catch (Exception ex)
                {
                    ProjectSpecPrint.Util.AppUtils.Warn("Error rendering report:\r\n" + ex.Message, "ProjectSpec Print");
                    return false;
                }
                finally
                {
                    // The cursor is restored on every exit, including the early return for a busy
                    // render.
                    this.Cursor = Cursors.Default;
                }
            }
            finally
            {
                if (firstRender)
                {
                    _isPreviewRendering = false;
                    UpdateUI();
                }
            }
        }

        internal bool DeleteReport()
        {
            return DeleteReport(false);
        }

        internal bool DeleteReport(bool quiet)
        {
            return DeleteReport(_reportList.SelectedItem, quiet);
        }

        /// <summary>
        /// Removes the given report, after a confirmation unless quiet. Returns false when ri is
        /// null or the user does not answer Yes. The selection stays at the old selected index, or
        /// moves to the last item if that index is now past the end. For example, deleting index 2
        /// of 3 selects index 1, and deleting the only report sets the index to -1.
        /// </summary>
        internal bool DeleteReport(ProjectSpecPrint.Util.ReportItem ri, bool quiet)
        {
            if (ri == null)
                return false;

            if (!quiet && ProjectSpecPrint.Util.AppUtils.Ask(string.Format("Are you sure you want to delete the '{0}' report?\r\nThis action cannot be undone.", ri.ToString()),
                MessageBoxButtons.YesNo, "ProjectSpec Print") != DialogResult.Yes)
                return false;

            int index = _reportList.SelectedIndex;
            _reportList.Items.Remove(ri);
            int cnt = _reportList.Items.Count;
            _reportList.SelectedIndex = (index < cnt) ? index : cnt - 1;
            _dirty = true;

            UpdateReportList();
            UpdateUI();

            return true;
        }

        /// <summary>
        /// Returns whether the caller may go on and replace the current template. It also sets
        /// _saveRecentReport: the save result on Yes, true on No unless the file is new, false on
        /// Cancel, and true when nothing is unsaved. Any dialog result other than Yes, No or Cancel
        /// returns false.
        /// </summary>
        private bool DiscardChangesOK()
        {
            if (_dirty)
            {
                switch (ProjectSpecPrint.Util.AppUtils.Ask("Would you like to save the changes you made to this file?", MessageBoxButtons.YesNoCancel,
                    "ProjectSpec Print"))
                {
                    case DialogResult.Yes:
                        _saveRecentReport = SaveFile(false);
                        return _saveRecentReport;
                    case DialogResult.No:
                        _saveRecentReport = _new ? false : true;
                        return true;
                    case DialogResult.Cancel:
                        _saveRecentReport = false;
                        return false;
                }
                return false;
            }

            _saveRecentReport = true;
            return true;
        }

        /// <summary>
        /// Saves through SaveFileInternal; when _noFile is set, TemplateFileName is put back to the
        /// name it had before the save, whatever the dialog chose.
        /// </summary>
        private bool SaveFile(bool prompt)
        {
            string tmpPath = TemplateFileName;
            bool retVal = SaveFileInternal(prompt);
            if (_noFile)
            {
                TemplateFileName = tmpPath;
            }
            return retVal;
        }

        /// <summary>
        /// Writes every report in the list, in list order, as a child of a "Reports" root element
        /// in TemplateFileName. The user is asked for a path when prompt is set or no name is
        /// known. Returns false when the dialog gives null or writing throws; in that case _dirty
        /// stays set.
        /// </summary>
        private bool SaveFileInternal(bool prompt)
        {
            // save file name
            if (prompt || TemplateFileName == null || TemplateFileName.Length == 0)
            {
                using (new SaveFileDialog())
                {
                    TemplateFileName = AppDlgs.SaveFile("Save template File");
                }
                if (TemplateFileName == null)
                    return false;

                // A newly chosen path enters the recent list as soon as it is picked, before
                // anything is written.
                AddRecentFile(TemplateFileName);
            }

            Cursor = Cursors.WaitCursor;
            XmlTextWriter xmlWriter = null;
            try
            {
                // A null encoding makes XmlTextWriter write UTF-8 and leave the encoding attribute
                // out of the XML declaration.
                xmlWriter = new XmlTextWriter(TemplateFileName, null);
                xmlWriter.Formatting = Formatting.Indented;
                xmlWriter.Indentation = 2;
                xmlWriter.WriteStartDocument();
                xmlWriter.WriteStartElement("Reports");
                int cntReports = _reportList.Items.Count;
                for (int i = 0; i < cntReports; i++)
                {
                    ProjectSpecPrint.Util.ReportItem ri = (ProjectSpecPrint.Util.ReportItem)this._reportList.Items[i];
                    ShowStatus(string.Format("Saving {0} of {1}: '{2}'", i + 1, cntReports, ri.ToString()));
                    ri._report.Save(xmlWriter, _embedImages, false);
                }

                xmlWriter.WriteEndElement();
                xmlWriter.Close();

                // The file is marked clean only after every report has been written and the writer
                // closed.
                _dirty = false;
                UpdateUI();
            }
            catch (Exception ex)
            {
                ProjectSpecPrint.Util.AppUtils.Warn(ex.Message, "ProjectSpec Print");
                return false;
            }
            finally
            {
                if (xmlWriter != null)
                    xmlWriter.Close();
                Cursor = Cursors.Default;
            }

            return true;
        }

        /// <summary>
        /// Moves fileName to the front of the recent list, or inserts it there. When the list is
        /// already at cMaxRecentFilesCount, the oldest entry is dropped first. For example, [a, b,
        /// c] plus c becomes [c, a, b]. Paths are compared with the list's Equals, so they must
        /// match exactly. The menu is rebuilt and the list saved each time.
        /// </summary>
        private void AddRecentFile(string fileName)
        {
            // move or insert file into recent files list
            int i = _recentFiles.IndexOf(fileName);
            if (i != -1)
            {
                // file already in list, move to front
                object tmp = _recentFiles[i];
                _recentFiles.RemoveAt(i);
                _recentFiles.Insert(0, tmp);
            }
            else
            {
                // file not in list, insert at front
                if (_recentFiles.Count >= ProjectSpecPrint.Util.AppUtils.cMaxRecentFilesCount)
                    _recentFiles.RemoveAt(_recentFiles.Count - 1);
                _recentFiles.Insert(0, fileName);
            }

            // save updated recent files list and update the recent files list
            UpdateRecentFiles();
            ProjectSpecPrint.Util.AppSettings.SaveList(ProjectSpecPrint.Util.AppGlobal.recentFiles, _recentFiles, false);
        }

        /// <summary>
        /// Removing a path that is not in the list changes nothing, but the menu is still rebuilt
        /// and the list saved.
        /// </summary>
        private void DeleteRecentFile(string fileName)
        {
            _recentFiles.Remove(fileName);
            UpdateRecentFiles();
            ProjectSpecPrint.Util.AppSettings.SaveList(ProjectSpecPrint.Util.AppGlobal.recentFiles, _recentFiles, false);
        }

        /// <summary>
        /// Setting the value it already has does nothing; any change is handed to SetDesignMode.
        /// </summary>
        private bool ReportDesignMode
        {
            get
            {
                return _reportDesignMode;
            }
            set
            {
                if (value == _reportDesignMode)
                    return;

                SetDesignMode(value);
            }
        }

        private bool UIUpdating
        {
            get
            {
                return _UIUpdateCounter != 0;
            }
        }

        /// <summary>
        /// Returns name followed by the lowest number from 1 up that no field of the designer's
        /// current report uses. For example, "Box" with Box1 and Box2 taken gives "Box3". The loop
        /// has no upper bound and ends at the first free number.
        /// </summary>
        internal string GetUniqueFieldName(string name)
        {
            C1Report rpt = _designer.Report;
            FieldCollection fields = rpt.Fields;
            for (int i = 1; ; i++)
            {
                string fldName = name + i.ToString();
                if (!fields.Contains(fldName))
                    return fldName;
            }
        }

        /// <summary>
        /// Same search as GetUniqueFieldName with the fixed base "Field".
        /// </summary>
        internal string GetUniqueFieldName_Copy()
        {
            C1Report rpt = _designer.Report;
            FieldCollection fields = rpt.Fields;
            for (int i = 1; ; i++)
            {
                string fldName = "Field" + i.ToString();
                if (!fields.Contains(fldName))
                    return fldName;
            }
        }

        /// <summary>
        /// Returns false for a null or empty name, and otherwise true only if no other report in
        /// the list has that name, compared case-insensitively. The entry holding rpt itself is
        /// skipped, so a report does not clash with its own name.
        /// </summary>
        private bool IsUniqueName(C1Report rpt, string name)
        {
            if (name == null || name.Length == 0)
                return false;

            foreach (ProjectSpecPrint.Util.ReportItem ri2 in _reportList.Items)
            {
                if (((object)ri2._report).Equals(rpt))
                    continue;

                if (string.Compare(name, ri2._report.ReportName, true) == 0)
                    return false;
            }

            return true;
        }

        private bool IsUniqueName(C1Report rpt)
        {
            return IsUniqueName(rpt, rpt.ReportName);
        }

        /// <summary>
        /// Returns false and leaves the name alone when it is already unique. Otherwise it removes
        /// a trailing " &lt;digits&gt;" and tries " 1", " 2", and so on until a free name is found,
        /// which it assigns before returning true. For example, "Sales 3" becomes "Sales 1" if that
        /// is free; an empty name becomes "Report 1".
        /// </summary>
        private bool EnsureUniqueName(C1Report rpt)
        {
            if (IsUniqueName(rpt))
                return false;

            string name = rpt.ReportName;
            if (name == null || name.Length == 0)
                name = "Report";

            string temp = System.Text.RegularExpressions.Regex.Replace(name, "(.+) [0-9]+$", "$1");
            for (int i = 1; ; i++)
            {
                string s = string.Format("{0} {1}", temp, i);
                if (IsUniqueName(rpt, s))
                {
                    rpt.ReportName = s;
                    return true;
                }
            }
        }

        /// <summary>
        /// Rebuilds a report from a definition string in the custom clipboard format and adds it to
        /// the list. Returns false when the data holds no such string. A move keeps the report's
        /// name, while a copy is renamed to be unique. When the list is unsorted, the report is
        /// placed at the item under the mouse pointer; otherwise it is added to the end. It is then
        /// selected and the file marked as changed.
        /// </summary>
        private bool PasteDataObject(IDataObject obj, bool move = false)
        {
            string rt = obj.GetData(_cfReport.Name) as string;
            if (rt == null)
            {
                return false;
            }

            // use a temporary report so the events get wired correctly
            C1Report rpt = new C1Report();
            rpt.ReportDefinition = rt;
            if (!move)
            {
                // pasting/dropping a used report: adjust report name
                EnsureUniqueName(rpt);
            }

            ProjectSpecPrint.Util.ReportItem ri = new ProjectSpecPrint.Util.ReportItem(rpt);
            if (this._reportList.Sorting == SortOrder.None)
            {
                // drop report at mouse position
                Point p = this._reportList.PointToClient(Control.MousePosition);
                ListViewItem item = _reportList.GetItemAt(p.X, p.Y);
                // When the pointer is not over an item, the report goes at the end of the list.
                int index = (item == null) ? _reportList.Items.Count : item.Index;
                _reportList.Items.Insert(index, ri);
            }
            else
            {
                // drop report at end of the list
                _reportList.Items.Add(ri);
            }
            _reportList.SelectedIndex = ri.Index;

            _dirty = true;
            UpdateUI();
            UpdateReportList();

            return true;
        }

        /// <summary>
        /// Applies a committed edit from the font name, font size or page number box; commits from
        /// any other ribbon item are ignored.
        /// </summary>
        private void RibbonChangeCommitted(RibbonItem item)
        {
            if (item == this.rcbFontName)
            {
                DoSetFontName();
            }
            else if (item == this.rcbFontSize)
            {
                DoSetFontSize();
            }
            else if (item == this.rebPageNo)
            {
                DoSetPageNo();
            }
        }
        #endregion
    }
}
