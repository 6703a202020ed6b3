/*
 * Lets the user pick a template XML file and one named report inside it from three tabs, then
 * hands the file path and report name to MainForm to print, preview or edit. The Default tab scans
 * a fixed folder, the User tab lists files picked in an Open dialog and saved as a list through
 * AppSettings, and the Recent tab rebuilds its list from saved "path*report" strings each time it
 * is shown. Every tab's selection handlers write the shared fields selectedFile and
 * selectedSubReport, and each action button reads them. Switching tabs does not clear them, so a
 * button acts on the last choice made in any tab. The two-argument LoadSubReports parses into the
 * shared xmlDoc, and its callers must read reports from xmlDoc before anything loads another file.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
using System.IO;
using System.Xml;
using C1.C1Report;
using SifDataBase;
using ProjectSpecPrint.Util;
using C1.Win.C1Sizer;

namespace ProjectSpecPrint
{
    public partial class StartForm : global::C1.Win.C1Ribbon.C1RibbonForm
    {
        //Set up local variables
        string _sifPath;
        /// <summary>
        /// Used by plain string concatenation with file names, as in DefaultTemplatePath + name +
        /// ".xml", so the value must end with a directory separator to point inside the folder.
        /// </summary>
        string DefaultTemplatePath;
        /// <summary>
        /// Full path of the chosen template, or null when nothing is chosen. For a moment after a
        /// User-tab click it holds only the bare template name; selecting a report then replaces it
        /// with the full path.
        /// </summary>
        string selectedFile;
        /// <summary>
        /// Name of the report inside selectedFile; Print, Preview and Edit do nothing while this or
        /// selectedFile is null.
        /// </summary>
        string selectedSubReport;
        /// <summary>
        /// Each entry has the form "path*reportName"; the Recent tab splits it at the first '*'.
        /// </summary>
        ArrayList _recentReports;
        SifDataBase.clsMain cSifData = new SifDataBase.clsMain();
        string strMdbName = string.Empty;
        SifDataBase.clsFile cfile = new SifDataBase.clsFile();
        /// <summary>
        /// Default-tab list positions, -1 for none; Edit_Click uses them to restore the selection
        /// after the editor closes.
        /// </summary>
        int selectedFileIndex = -1;
        int selectedSubReportIndex = -1;
        /// <summary>
        /// Full paths of the loaded user templates in load order, grown one slot at a time by
        /// AddUserTemplate and searched by name when a user template is selected.
        /// </summary>
        string[] userReportSource;
        /// <summary>
        /// Shared document filled by LoadSubReports(string, bool); its contents are replaced on
        /// every call, including during the folder scan.
        /// </summary>
        XmlDocument xmlDoc = new XmlDocument();
        /// <summary>
        /// Files from the most recent Open dialog; SaveAsDefault_Click copies them into the default
        /// folder and then resets this to null.
        /// </summary>
        string[] browseFiles;
        /// <summary>
        /// Set when a copy reached the default folder, so the next return to the Default tab
        /// rescans it.
        /// </summary>
        bool SavedDefault;
        /// <summary>
        /// Full path of the user template resolved on the last User-tab selection;
        /// SaveAsDefault_Click and the Delete menu use it.
        /// </summary>
        string selectedUserTemplate;
        ArrayList currentUserTemplates = new ArrayList();
        /// <summary>
        /// Settings key under which the user template path list is loaded and saved.
        /// </summary>
        string userTemplate = "userTemplate";

        //Main
        public StartForm(string sifPath)
        {
            InitializeComponent();
            _sifPath = sifPath;          
            // Read once here, so a later change to the global path does not affect this form.
            DefaultTemplatePath = AppUtils.defaultTemplatePath;
        }

        //Load all the .xml files into Default Template Tab
        private void LoadDefaultTemplates()
        {
            //Get all the files
            DefaultTemplates.Items.Clear();
            defaultReports.Items.Clear();
            string[] files = null;
            try
            {
                // The pattern has no dot, so any name ending in "xml" matches. A missing or
                // unreadable folder is swallowed and leaves files null, so both lists stay empty.
                files = Directory.GetFiles(DefaultTemplatePath, "*xml");
            }
            catch
            { 
            }
            //check xml file, add to Default Templates list
            if (files != null)
            {
                foreach (string f in files)
                {
                    // Each candidate is parsed quietly and kept only if it holds at least one
                    // named report. Files that are not XML return null instead of throwing.
                    if ((File.Exists(f)) && (LoadSubReports(f, true) != null))
                    {
                        string name = Path.GetFileNameWithoutExtension(f);
                        // The list is Sorted, so names appear alphabetically whatever order the
                        // folder returned them in.
                        DefaultTemplates.Items.Add(name);
                    }
                }
                
                if (DefaultTemplates.Items.Count > 0)
                {
                    // Selecting the first name raises DefaultTemplates_SelectedIndexChanged, which
                    // fills defaultReports and in turn picks a report. As a result the form opens
                    // with a template and a report already chosen.
                    DefaultTemplates.SelectedIndex = 0;
                }
                DefaultTemplates.HorizontalScrollbar = true;
                defaultReports.HorizontalScrollbar = true;
            }
        }

        //Load The Selected The Xml Form Default Template List
        private void UpdateDefaultReports(string[] reports, XmlDocument doc)
        {
            defaultReports.BeginUpdate();
            defaultReports.Items.Clear();

            int count = reports.Length;
            for (int i = 0; i < count; i++)
            {
                // Each name gets a fresh C1Report loaded from the same document. A report that
                // fails shows a message and the loop goes on with the next name.
                C1Report rpt = new C1Report();
                try
                {
                    //load the report and add it to the template list.
                    rpt.Load(doc, reports[i]);
                    defaultReports.Items.Add(
                        new ReportItem(rpt));
                }
                catch (Exception ex)
                {
                    AppUtils.MsgBox(
                        string.Format("Failed to load report '{0}' because of the following error:\r\n{1}",
                        reports[i], ex.Message), "ProjectSpec Print");
                }
            }

            defaultReports.EndUpdate();
            if (defaultReports.Items.Count > 0)
            {
                // Raises defaultReports_SelectedIndexChanged, which sets selectedSubReport to the
                // alphabetically first report.
                defaultReports.SelectedIndex = 0;
            }
        }

        //Load Form Browsing, And  Recent Tab 
        private void LoadSubReports(string fileName, bool quiet, bool recent, ListViewGroup group)
        {
            msg.Text = "Loading template....";
            // Lets the status text repaint before the blocking file load starts.
            Application.DoEvents();

            Cursor = Cursors.WaitCursor;
            XmlDocument doc = new XmlDocument();
            doc.PreserveWhitespace = true;
            // Exceptions from Load are not caught here and go to the caller.
            doc.Load(fileName);
            // Returns the report names found in the document; null means none were found and
            // nothing is listed.
            string[] reports = _reportRender.GetReportInfo(doc);
            if (reports == null)
            {
                if (!quiet)
                {
                    AppUtils.MsgBox(
                        string.Format(
                        "Cannot find any reports in '{0}'.\r\n" +
                        "Please make sure the file contains Reports and that the reports have Names.", fileName),
                        "ProjectSpec Print");
                }
                Cursor = Cursors.Default;
                return;
            }
            // False rebuilds the Default tab's report list. True appends rows to the Recent list
            // under the given group.
            if (recent == false)
            {
                UpdateDefaultReports(reports, doc);
                
            }
            else
            {
                UpdateRecentReports(reports, doc, fileName, group);
            }
            
            Cursor = Cursors.Default;
            msg.Text = "";
        }

        //load Default Templates' subreports
        private string [] LoadSubReports(string fileName, bool quiet)
        {
            msg.Text = "Loading template....";
            Application.DoEvents();

            Cursor = Cursors.WaitCursor;
            // Loads into the shared field, so on success xmlDoc holds this file until the next
            // call.
            xmlDoc.PreserveWhitespace = true;
            try
            {
                xmlDoc.Load(fileName);
            }
            catch (XmlException)
            {
                // a file that is not well-formed XML holds no reports
                Cursor = Cursors.Default;
                // Only XML parse errors are caught; I/O errors still propagate to the caller.
                return null;
            }
            string[] reports = _reportRender.GetReportInfo(xmlDoc);
            if (reports == null)
            {
                if (!quiet)
                {
                    AppUtils.MsgBox(
                        string.Format(
                        "Cannot find any reports in '{0}'.\r\n" +
                        "Please make sure the file contains Reports and that the reports have Names.", fileName),
                        "ProjectSpec Print");
                }
                Cursor = Cursors.Default;
                return null;
            }            

            Cursor = Cursors.Default;
            msg.Text = "";

            // The caller must load these names from xmlDoc before any other call replaces its
            // contents.
            return reports;
        }

        //Update Recent Report Tab
        private void UpdateRecentReports(string[] reports, XmlDocument doc, string fp, ListViewGroup group)
        {
            // The rows are appended, not cleared first, so repeated calls add to the existing
            // list.
            int count = reports.Length;
            for (int i = 0; i < count; i++)
            {
                C1Report rpt = new C1Report();
                try
                {
                    //load the report and add it to the template list.
                    rpt.Load(doc, reports[i]);
                    // Column 0 holds the report text and column 1 the file path, the order
                    // lstRecentTemplate_SelectedIndexChanged reads back.
                    lstRecentTemplate.Items.Add(
                        new ListViewItem(new string[] {new ReportItem(rpt).ToString(),fp}, group));
                }
                catch (Exception ex)
                {
                    AppUtils.MsgBox(
                        string.Format("Failed to load report '{0}' because of the following error:\r\n{1}",
                        reports[i], ex.Message), "ProjectSpec Print");
                }
            }
        }

        //Load Form
        private void StartForm_Load(object sender, EventArgs e)
        {
            //Load Default Templates
            LoadDefaultTemplates();

            //Load Recent Reports
            InitRecentReport();

            //Load User Templates
            loadUserTemplates();

            // The Default tab is selected at start, and only tabControl1_SelectedIndexChanged
            // enables this button, on the User tab.
            SaveAsDefault.Enabled = false;
        }

        /// <summary>
        /// Reads the saved user template paths and drops entries AppSettings rejects, saving the
        /// list back if that changed it, then lists the rest through AddUserTemplate. If LoadList
        /// returns null, the User tab stays empty and currentUserTemplates is null.
        /// </summary>
        private void loadUserTemplates()
        {
            string[] userTemplateSource = null;

            currentUserTemplates = AppSettings.LoadList(userTemplate);

            if (currentUserTemplates != null)
            {
                currentUserTemplates = AppSettings.removeBadFiles(currentUserTemplates);

                if (AppSettings.changedList)
                {
                    AppSettings.SaveList(userTemplate, currentUserTemplates, false);
                    // Reset after saving, so a later check does not save the list again.
                    AppSettings.changedList = false;
                }

                // Copies the ArrayList into a string array because AddUserTemplate takes string[].
                userTemplateSource = new string[currentUserTemplates.Count];
                for (int i = 0; i < currentUserTemplates.Count; i++)
                {
                    userTemplateSource[i] = (string)currentUserTemplates[i];
                }
                //load the file names

                lstUserTemplate.Items.Clear();

                if (userTemplateSource != null)
                {
                    // AddUserTemplate stops at the first file that fails to parse or has no
                    // reports, so saved entries after it are not listed.
                    AddUserTemplate(userTemplateSource);
                }
            }

        }
        //Recent Report Initial
        private void InitRecentReport()
        {
            _recentReports = AppSettings.LoadList(AppGlobal.recentReports);
            // A null result means the loaded list is kept as it is.
            ArrayList removebad = AppSettings.removeBadReports(_recentReports);
            if (removebad != null)
            {              
                _recentReports = removebad;
            }
           
        }

        //Print Fucntion
        private void Print_Click(object sender, EventArgs e)
        {
            if (selectedFile != null && selectedSubReport != null)
            {
                if (File.Exists(selectedFile))
                {
                    // The start form is hidden while the modal MainForm runs and is shown again
                    // when it returns.
                    Visible = false;
                    // Print passes false, true as the last two arguments, Preview passes true,
                    // false and Edit passes false, false.
                    MainForm f = new MainForm(_sifPath, selectedFile, selectedSubReport, false, true);
                    f.ShowDialog();
                    // Recorded in the same "path*report" form the Recent tab splits, once MainForm
                    // has closed.
                    AppUtils.AddRecentReports(selectedFile + "*" + selectedSubReport, _recentReports);
                    Visible = true;
                }
                else
                {
                    AppUtils.MsgBox(
                    "The selected template does not exist.\n\rIt may have been removed/deleted.", "ProjectSpec Print");
                }
            }
        }

        //Cancel Function
        private void Cancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        //Edit Function
        private void Edit_Click(object sender, EventArgs e)
        {
            //Only when you select some file and some subReport
            if (selectedFile != null && selectedSubReport != null)
            {
                if (File.Exists(selectedFile))
                {
                    Cursor.Current = Cursors.WaitCursor;
                    Visible = false;
                    MainForm f = new MainForm(_sifPath, selectedFile, selectedSubReport, false, false);
                    f.ShowDialog();
                    AppUtils.AddRecentReports(selectedFile + "*" + selectedSubReport, _recentReports);
                    //after opening the Editor, reset the templates combo
                    int sfi = selectedFileIndex;
                    int ssri = selectedSubReportIndex;
                    string sf = selectedFile, ssr = selectedSubReport;
                    // Clearing and then re-setting the saved index makes
                    // DefaultTemplates_SelectedIndexChanged reload the template's reports from
                    // disk, so edits show up. For example, with sfi 2 and ssri 1, template 2 is
                    // reloaded, its first report is auto-selected, and then report 1 is selected
                    // again.
                    DefaultTemplates.ClearSelected();
                    defaultReports.Items.Clear();
                    // Lets the cleared state be processed before the indices are restored.
                    Application.DoEvents();
                    DefaultTemplates.SelectedIndex = sfi;
                    defaultReports.SelectedIndex = ssri;
                    // A choice from the User or Recent tab is kept; only the Default tab's follows its lists.
                    if (tabControl1.SelectedIndex != 0)
                    {
                        selectedFile = sf;
                        selectedSubReport = ssr;
                    }
                    Visible = true;
                }
                else
                {
                    AppUtils.MsgBox(
                    "The selected template does not exist.\n\rIt may have been removed/deleted.", "ProjectSpec Print");
                }
            }
            else
            {
                AppUtils.MsgBox("Select a template to edit.", "Select a template");
            }
        }

        //When Default Templates' Index Changed, the report list change too
        private void DefaultTemplates_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Set to -1 when ClearSelected runs, and the path is then left unchanged.
            selectedFileIndex = DefaultTemplates.SelectedIndex;
            if (selectedFileIndex >= 0)
            {
                // Built by concatenation; for example, folder "C:\T\" and item "Spec" give
                // "C:\T\Spec.xml".
                selectedFile = DefaultTemplatePath + DefaultTemplates.SelectedItem.ToString() + ".xml";
                defaultReports.Items.Clear();
                // With recent false, this fills defaultReports and selects its first report, which
                // sets selectedSubReport.
                LoadSubReports(selectedFile, true, false, null);
            }
        }

        //When the report view in defaultReports set the selected data
        private void defaultReports_SelectedIndexChanged(object sender, EventArgs e)
        {
            selectedSubReportIndex = defaultReports.SelectedIndex;
            if (selectedSubReportIndex >= 0)
            {
                // The list shows each ReportItem's text, which is also the name passed on to
                // MainForm.
                selectedSubReport = defaultReports.SelectedItem.ToString();
            }
        }

        //When you click outside all the templates will get out selected
        private void DefaultTemplates_MouseDown(object sender, MouseEventArgs e)
        {
            // -1 means the click landed on empty space below the items. All Default-tab selection
            // state is then reset, so the buttons do nothing.
            if (DefaultTemplates.IndexFromPoint(e.X, e.Y) == -1)
            {
                DefaultTemplates.ClearSelected();
                defaultReports.Items.Clear();
                selectedFile = null;
                selectedFileIndex = -1;
                selectedSubReport = null;
                selectedSubReportIndex = -1;
            }
        }

        //When Recent Report Tab Index Changed Set the Data
        private void lstRecentTemplate_SelectedIndexChanged(object sender, EventArgs e)
        {
            ListView.SelectedIndexCollection items = lstRecentTemplate.SelectedIndices;
            if (items.Count >= 1)
            {
                ListViewItem itemToBeSelect = lstRecentTemplate.Items[items[0]];
                // Rows are built as {report, path}, so column 1 is the file and column 0 the
                // report name.
                selectedFile = itemToBeSelect.SubItems[1].Text;
                selectedSubReport = itemToBeSelect.SubItems[0].Text;
            }
            else
            {
                selectedFile = null;
                selectedSubReport = null;
            }
        }

        //Preciew
        private void Preview_Click(object sender, EventArgs e)
        {
            if (selectedFile != null && selectedSubReport != null)
            {
                if (File.Exists(selectedFile))
                {
                    Visible = false;
                    MainForm f = new MainForm(_sifPath, selectedFile, selectedSubReport, true, false);
                    f.ShowDialog();
                    AppUtils.AddRecentReports(selectedFile + "*" + selectedSubReport, _recentReports);
                    Visible = true;
                }
                else
                {
                    AppUtils.MsgBox(
                    "The selected template does not exist.\n\rIt may have been removed/deleted.", "ProjectSpec Print");
                }
            }
            
        }

        //Unused function
        private string BrowseForTemplateFolder(string Desc, string defaultPath)
        {
            // Returns the folder the user confirmed, or null if the dialog was cancelled.
            FolderBrowserDialog od = new FolderBrowserDialog();          
            od.Description = Desc;
            od.SelectedPath = defaultPath;
            if (od.ShowDialog() == DialogResult.OK)
            {
                return od.SelectedPath;
            }
            return null;
        }

        //When Tab Change the text should change
        private void tabControl1_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Tab indices follow the order the designer adds them: 0 Default, 1 User, 2 Recent.
            if (tabControl1.SelectedIndex == 1)
            {
                lblOpen.Focus();
                SaveAsDefault.Enabled = true;
                msg.Text = "User template(s)...";
            }
            else if (tabControl1.SelectedIndex == 2)
            {
                //load Recent reports
                _recentReports = AppSettings.LoadList(AppGlobal.recentReports);
                ArrayList removebad = AppSettings.removeBadReports(_recentReports);
                if (removebad != null)
                {
                    _recentReports = removebad;
                }
               
                if (_recentReports != null)
                {
                    // The Recent list is rebuilt from saved settings each time the tab is shown,
                    // so it reflects reports opened since the last visit.
                    lstRecentTemplate.Items.Clear();
                    for (int i = 0; i < _recentReports.Count; i++)
                    {                                               
                        string strSource;
                        string temp = (string)_recentReports[i];
                        // For an entry "C:\T\Spec.xml*Summary", strSource becomes "Summary" and
                        // temp becomes "C:\T\Spec.xml". Every entry must contain '*', because
                        // otherwise Substring(0, -1) throws.
                        int index = temp.IndexOf("*");
                        strSource = temp.Substring(index + 1);
                        temp = temp.Substring(0, index);
                        
                        // Entries whose file no longer exists are left out of the list but stay in
                        // the saved list.
                        if (File.Exists(temp))
                        {
                            lstRecentTemplate.Items.Add(
                            new ListViewItem(new string[] { strSource, temp })
                            );
                        }
                    }
                }
                SaveAsDefault.Enabled = false;
                msg.Text = "Recent template(s)...";
            }
            else if (tabControl1.SelectedIndex == 0)
            {
                SaveAsDefault.Enabled = false;
                //Load Default Reports                
                if (SavedDefault)
                {
                    // The folder is rescanned only after SaveAsDefault copied a file in. A rescan
                    // selects the first template again.
                    LoadDefaultTemplates();
                }
                SavedDefault = false;
                msg.Text = "Default template(s)...";
            }
        }

        //Add User Template
        private bool AddUserTemplate(string[] fns)
        {
            // Set once any file in this call has been listed; Open_Click saves the path list only
            // when this is true.
            bool loaded = false;

                // Each call adds the sources of the files it loads to those of earlier calls, and
                // all of them are searched on selection.
                int i = userReportSource == null ? 0 : userReportSource.Length;
                foreach (string fn in fns)
                {
                    // This is a case-sensitive substring test, so a name like "a.XML" is skipped
                    // without a message.
                    if (fn.IndexOf(".xml") != -1)
                    {

                        if (File.Exists(fn))
                        {

                            //add to the list
                            XmlDocument doc = new XmlDocument();
                            doc.PreserveWhitespace = true;
                            try
                            {
                                doc.Load(fn);
                            }
                            catch (Exception xmlErr)
                            {
                                AppUtils.MsgBox(xmlErr.Message, "xml file error");
                                // Returns at once and skips the remaining files. Files already
                                // added in this call stay listed, but false makes Open_Click skip
                                // saving.
                                return false;
                            }
                            string[] reports = _reportRender.GetReportInfo(doc);
                            if (reports == null)
                            {
                                AppUtils.MsgBox(
                                    string.Format(
                                    "Cannot find any reports in '{0}'.\r\n" +
                                    "Please make sure the file contains Reports and that the reports have Names.", fn),
                                    "template error");
                                return false;
                            }
                            //copy file to report source list   
                            string fileName = Path.GetFileNameWithoutExtension(fn);

                            // Only the name without extension is shown. Selection maps it back to
                            // a path by searching userReportSource for name + ".xml".
                            lstUserTemplate.Items.Add(fileName);
                            
                            // Resize on a null array creates a one-element array; i is the next
                            // free slot.
                            Array.Resize(ref userReportSource, i + 1);
                            userReportSource[i] = fn;
                            // kept (and saved by Open_Click) only once its reports are found
                            if (!currentUserTemplates.Contains(fn))
                                currentUserTemplates.Add(fn);
                            i++;

                            loaded = true;
                        }
                    }
                }

                if (loaded)
                {
                    lstUserTemplate.Select();
                    // With ascending sorting, item 0 is the alphabetically first template, not
                    // necessarily one just added. Selecting it raises
                    // lstUserTemplate_SelectedIndexChanged, which lists its reports.
                    lstUserTemplate.Items[0].Selected = true;
                    lstUserTemplate.Items[0].Focused = true;
                }

            return loaded;
        }
        //Add User Template
        private void Open_Click(object sender, EventArgs e)
        {
            //Open a Dialog
            if (fileDlg.ShowDialog() == DialogResult.OK)
            {
                //Browsed Files
                browseFiles = fileDlg.FileNames;

                if (browseFiles !=null)
                {
                    // Removes paths already in currentUserTemplates, so the same file is not
                    // listed twice.
                    string[] theNeededFileNames = UserTemplatesNotInList(browseFiles);

                    if (theNeededFileNames != null)
                    {
                        //Add User Template and update template list
                        if (AddUserTemplate(theNeededFileNames))
                        {
                            //Save User Templates
                            AppSettings.SaveList(userTemplate, currentUserTemplates, false);
                        }                       
                    }
                }
            }
        }

        /// <summary>
        /// Returns the browsed paths that do not exactly match (case-sensitive) a path in
        /// currentUserTemplates, or null if none remain. For example, browsing {A, B} with {B}
        /// saved returns {A}. The loop runs backward so that RemoveAt does not shift entries not
        /// yet checked, and browseUserFiles[i] still matches temp[i] at each step.
        /// </summary>
        private string[] UserTemplatesNotInList(string[] browseUserFiles)
        {
            string[] notInList = browseUserFiles;

            ArrayList temp = new ArrayList();

            for (int i = 0; i < browseUserFiles.Length; i++)
            {

                temp.Add(browseUserFiles[i]);

            }
            if (currentUserTemplates != null)
            {

                notInList = new string[currentUserTemplates.Count];

                for (int i = temp.Count - 1; i >= 0; i--)
                {
                    for (int j = 0; j < currentUserTemplates.Count; j++)
                    {
                        if (browseUserFiles[i] == ((string)currentUserTemplates[j]))
                        {
                            temp.RemoveAt(i);
                        }

                    }
                }
            }



            if (temp == null || (temp.Count == 0))
            {
                notInList = null;
            }
            else
            {
                notInList = new string[temp.Count];
                for (int i = 0; i < temp.Count; i++)
                {

                    notInList[i] = (string)temp[i];
                }
            }
            return notInList;

        }

        //Select a User Template
        private void lstUserTemplate_SelectedIndexChanged(object sender, EventArgs e)
        {
            ListView.SelectedIndexCollection items = lstUserTemplate.SelectedIndices;

            if (items.Count >= 1)
            {
                this.Cursor = Cursors.WaitCursor;
               
                ListViewItem itemToBeSelect = lstUserTemplate.Items[items[0]];

                // This holds only the bare name for now; selecting a report at the end of this
                // method replaces it with the full path.
                selectedFile = itemToBeSelect.SubItems[0].Text; 
                
                lstUserReport.Items.Clear();
               
               
                // Matched with Contains, and the last match wins. For example, "Spec" matches both
                // "C:\a\Spec.xml" and "C:\b\MySpec.xml", and the later of the two in
                // userReportSource is taken. With no match, the previous value is kept.
                for (int i = 0; i < userReportSource.Length; i++)
                {
                    if (userReportSource[i].Contains(selectedFile + ".xml"))
                    {
                        selectedUserTemplate = userReportSource[i];
                    }

  
                }
                if (File.Exists(selectedUserTemplate))
                {
                    // Must run right before the loop, because rpt.Load reads the shared xmlDoc
                    // this call fills.
                    string[] reports = LoadSubReports(selectedUserTemplate, true);
                    int count = reports.Length;
                    if (count > 0)
                    {
                        for (int i = 0; i < count; i++)
                        {
                            C1Report rpt = new C1Report();
                            try
                            {
                                //load the report and add it to the template list.
                                rpt.Load(xmlDoc, reports[i]);
                                // Rows are {report, path}, the order
                                // lstUserReport_SelectedIndexChanged reads back.
                                lstUserReport.Items.Add(
                                    new ListViewItem(new string[] { new ReportItem(rpt).ToString(), selectedUserTemplate })
                                   );
                            }
                            catch (Exception ex)
                            {
                                AppUtils.MsgBox(
                                    string.Format("Failed to load report '{0}' because of the following error:\r\n{1}",
                                    reports[i], ex.Message), "ProjectSpec Print");
                            }

                        }

                        // Selecting the first row raises lstUserReport_SelectedIndexChanged, which
                        // sets the full path and the report name.
                        if (lstUserReport.Items.Count > 0)
                            lstUserReport.Items[0].Selected = true;
                        for (int i = 0; i <= 1; i++)
                        {
                            // Columns 0 and 1, the report name and the source path, are sized to
                            // their content.
                            lstUserReport.AutoResizeColumn(i, ColumnHeaderAutoResizeStyle.ColumnContent);
                        }
                        this.Cursor = Cursors.Default;
                    }
                }
            }           
            else
            {
                // selectedSubReport is left unchanged, but with selectedFile null the buttons
                // still do nothing.
                lstUserReport.Items.Clear();
                selectedFile = null;
            }
        
        }

        //Check User Reports that if it selected
        private void defaultReports_MouseDown(object sender, MouseEventArgs e)
        {
            // A click on empty space clears the report, so the action buttons do nothing until a
            // report is chosen again. The template stays chosen.
            if (defaultReports.IndexFromPoint(e.X, e.Y) == -1)
            {
                defaultReports.ClearSelected();
                selectedSubReport = null;
            }
        }

        //If a User Report is chosen it's path should be availed and selectedItem should be updated
        private void lstUserReport_SelectedIndexChanged(object sender, EventArgs e)
        {
            ListView.SelectedIndexCollection items = lstUserReport.SelectedIndices;

            if (items.Count >= 1)
            {
                ListViewItem itemToBeSelect = lstUserReport.Items[items[0]];
                // Replaces the bare template name set by the template list with the full path
                // stored in column 1.
                selectedFile = itemToBeSelect.SubItems[1].Text;
                selectedSubReport = itemToBeSelect.SubItems[0].Text;
            }
            else
            {
                selectedFile = null;
                selectedSubReport = null;
            }
        }

        //Save As Default Function
        private void SaveAsDefault_Click(object sender, EventArgs e)
        {
            this.Cursor = Cursors.WaitCursor;
            try
            {
                if (browseFiles!=null)
                {
                    // Copies every file from the last Open dialog, not only the selected one.
                    // Names already present in the default folder are skipped and never
                    // overwritten.
                    for (int i = 0; i < browseFiles.Length; i++)
                    {
                        string fileName = Path.GetFileName(browseFiles[i]);
                        if (!File.Exists(DefaultTemplatePath + fileName))
                        {
                            File.Copy(browseFiles[i], DefaultTemplatePath + fileName);
                            SavedDefault = true;
                        }                
                    }
                    // Cleared, so a second click does not copy the same batch again.
                    browseFiles = null;
                }

                // The selected user template is copied as well, unless a file of that name is
                // already in the default folder.
                if (selectedUserTemplate != null && !File.Exists(DefaultTemplatePath + Path.GetFileName(selectedUserTemplate)))
                {
                    File.Copy(selectedUserTemplate, DefaultTemplatePath + Path.GetFileName(selectedUserTemplate));
                    SavedDefault = true;
                }
            }
            catch (Exception ex)
            {
                // A failed copy stops the remaining copies. Files copied before it stay copied,
                // and SavedDefault may already be set.
                AppUtils.MsgBox(ex.Message, "ProjectSpec Print");
            }
            Cursor = Cursors.Default;
        }

        //close the app
        private void StartForm_FormClosed(object sender, FormClosedEventArgs e)
        {
            Window.closeSpecPrintWindow();

        }

        private void tabControl1_MouseLeave(object sender, EventArgs e)
        {
            // Clears the per-tab hint shown when the tab changed.
            msg.Text = "";
        }

        //Open sifclient online help
        private void rbnOnlineHelp_Click(object sender, EventArgs e)
        {
            try
            {
                Help.ShowHelp(this, "ProjectSpec_help.chm", HelpNavigator.TopicId, "50");
            }
            catch (Exception ex)
            {
                // A help failure is shown as a message rather than thrown.
                AppUtils.MsgBox(string.Format("Can't show online help:\r\n{0}", ex.Message), "ProjectSpec Print");
            }
        }

        //Add some tool tip to the usr report tab
        private void lstUserReport_MouseHover(object sender, EventArgs e)
        {
            // Item tooltips are switched on at the first hover and stay on.
            lstUserReport.ShowItemToolTips = true;
            ListView.SelectedIndexCollection items = lstUserReport.SelectedIndices;
            if (items.Count >= 1)
            {
                ListViewItem itemToBeSelect = lstUserReport.Items[items[0]];
                lstUserReport.Items[0].ToolTipText = itemToBeSelect.SubItems[1].Text;
               
            }

        }

        //Add some tool tip to the recent report tab
        private void lstRecentTemplate_MouseHover(object sender, EventArgs e)
        {
            lstRecentTemplate.ShowItemToolTips = true;
            ListView.SelectedIndexCollection items = lstRecentTemplate.SelectedIndices;

            if (items.Count >= 1)
            {
                ListViewItem itemToBeSelect = lstRecentTemplate.Items[items[0]];
                lstRecentTemplate.Items[0].ToolTipText = itemToBeSelect.SubItems[1].Text;
              
            }
        }

        //Right Key Down Deleting Function
        private void contextMenuStrip_UserTemplate_ItemClicked(object sender, ToolStripItemClickedEventArgs e)      
        {

            // The Tag "Delete" is set on mnuDeleteUserTemplate in the designer.
            if ((string)e.ClickedItem.Tag == "Delete")
            {
                foreach (ListViewItem lvi in lstUserTemplate.SelectedItems)
                {

                    lstUserTemplate.Items.Remove(lvi);
                    // Removes the path resolved on the last selection and saves the list at once.
                    // MultiSelect is off, so at most one item is removed.
                    currentUserTemplates.Remove(selectedUserTemplate);
                    AppSettings.SaveList(userTemplate, currentUserTemplates, false);

                }
            
            }
        }
       
        //Right Key Down
        private void lstUserTemplate_MouseDown(object sender, MouseEventArgs e)
        {

            ListView.SelectedIndexCollection items = lstUserTemplate.SelectedIndices;

            // The context menu is attached only for a right click while an item is selected; in
            // every other case it is detached, so no menu appears.
            if (items.Count >= 1)
            {
                if (e.Button == MouseButtons.Right)
                {
                    lstUserTemplate.ContextMenuStrip = contextMenuStrip_UserTemplate;
                }
                else
                {
                    lstUserTemplate.ContextMenuStrip = null;
                }
            }
        }
    }
}
