using System;
using System.Collections;
using System.Data;
using System.Data.OleDb;
using System.Drawing;
using System.Drawing.Printing;
using System.Threading;
using System.IO;

using C1.Win.C1ReportDesigner;
using C1.Win.C1Sizer;
using C1.Win.C1Ribbon;
using C1.Win.C1Command;
using System.Runtime.Serialization.Formatters.Binary;
using System.Reflection;
using System.Drawing.Design;
using System.ComponentModel;
using C1.C1Preview;
using C1.C1Report;
using Microsoft.Win32;
using ProjectSpecPrint.Util;
using SifDataBase;
using System.Windows.Forms;

namespace ProjectSpecPrint
{
    /// <summary>
	/// Summary description for MainForm.
	/// </summary>
    public partial class MainForm : C1RibbonForm
  {
    #region ** fields
    // constants
    const string _regKey = @"Software\LanleVel\ProjectSpecPrint5";
    const float cMinZoom = 0.1f;
    const int cMaxHistoryMenuSize = 10;
    // form state
    internal bool _loadOnStartUp = true;                // reload last report on startup?
    internal bool _embedImages = true;                  // embed images in reports
    internal int _defaultExportIndex = 2;               // default export option
    internal string _defaultStyleName = string.Empty;   // default report style
    internal bool _syntaxCheck = true;                  // set background syntax check on/off
    internal bool _syntaxColoring = true;               // set syntax coloring on/off
    internal Font _scriptEditorFont = new Font("Courier New", 9);
    internal bool _showExportOptions = true;            // ask for export options
    string TemplateFileName = string.Empty;             // name of newly created report
    bool _reportDesignMode = true;
    DataFormats.Format _cfReport = DataFormats.GetFormat("cfC1Report");     // to support copy/paste of reports
    static float[] cFontSizes = new float[] { 8, 9, 10, 11, 12, 14, 16, 18, 20, 22, 24, 26, 28, 36, 48, 72 };
    static FieldAlignEnum[][] s_TextAlignMatrix = new FieldAlignEnum[][]
    {
        new FieldAlignEnum[] { FieldAlignEnum.LeftTop, FieldAlignEnum.CenterTop, FieldAlignEnum.RightTop, FieldAlignEnum.JustTop },
        new FieldAlignEnum[] { FieldAlignEnum.LeftBottom, FieldAlignEnum.CenterBottom, FieldAlignEnum.RightBottom, FieldAlignEnum.JustBottom },
        new FieldAlignEnum[] { FieldAlignEnum.LeftMiddle, FieldAlignEnum.CenterMiddle, FieldAlignEnum.RightMiddle, FieldAlignEnum.JustMiddle }
    };
    static Image s_CustomFieldImage = AppUtils.LoadResourceImage("CustomField.png");
    Actions _actions = new Actions();

    SifDataBase.clsFile cfile = new clsFile();
    SifDataBase.clsMain cSifData = new clsMain();

    /// <summary>
    /// Initializes new instance
    /// </summary>
    public MainForm(string sifFile, string selecttemplate, string selectReport, bool SelectPreviewBtn = false, bool SelectPrintBtn = false)
    {
        InitializeComponent();
        _sifPath = sifFile;
        _template = selecttemplate;
        _recentReport = selectReport;
        SelectTemplatePrint = SelectPrintBtn;
        SelectTemplatePreview = SelectPreviewBtn;

        // ## Start App with 80% of the Window size
        Screen _screen = Screen.FromPoint(Point.Empty);
        Location = System.Drawing.Point.Empty;
        Location = new Point((int)(_screen.Bounds.Width * cMinZoom), (int)(_screen.Bounds.Height * cMinZoom));
        Size = new Size((int)(_screen.Bounds.Width * .80)
            , (int)(_screen.Bounds.Height * .80));

        // Resize to a Minimum
        this.MinimumSize = new Size(400, 300);

        // set zoom slider minimum, maximum, and scale
        _zoomSliderScale = new ZoomSliderScale(cMinZoom, 5.0, rtbZoom.Minimum, rtbZoom.Maximum);

        // store the default font
        DefaultAppFont = SystemInformation.MenuFont;

        // don't autoscale, because it affects the ribbon's appearance
        this.AutoScaleMode = AutoScaleMode.None;
        this.Font = DefaultAppFont;

        // keep track of last pages displayed on both tabs
        _lastPreviewPage = dtpPages;
        _lastDesignPage = dtpReports;
        _lastDesignPage.Show();
        _lastDesignTab = rtDesign;


        // initialize font size list
        for (int i = 0; i < cFontSizes.Length; i++)
        {
            rcbFontSize.Items.Add(new RibbonButton(cFontSizes[i].ToString()));
        }

        // hide all drop-down buttons that don't have drop-downs:
        rbtnFieldDataField.ArrowVisible = false;
        rbtnFieldBarCode.ArrowVisible = false;
        rbtnFieldBoundPicture.ArrowVisible = false;
        rbtnFieldCheckBox.ArrowVisible = false;
        rbtnFieldSubReport.ArrowVisible = false;
        rbtnFieldRtf.ArrowVisible = false;
        rbtnFieldSubReport.ArrowVisible = false;
        rbtnFieldCommonCalculated.ArrowVisible = false;

        // select the design tab
        rbnMain.SelectedTab = rtDesign;

        _timer = new System.Windows.Forms.Timer();
        _timer.Interval = 500;
        _timer.Tick += new EventHandler(_timer_Tick);
        _timer.Start();
    }

    #region SIF database
    /// <summary>
    /// Will create a new SifDatabase
    /// </summary>
    /// <returns></returns>
    private bool CreateSifDatabase()
    {
        Cursor = Cursors.WaitCursor;
        clsMain cmain = new clsMain();
        if (!cmain.CreateSifDatabase(AppUtils.IniFilePath, _sifPath))
        {
            AppUtils.MsgBox("Creating SIF database failed. SpecPrint will be closed.", "SIF Database Error");
            Cursor = Cursors.Default;
            return false;
        }
        AppDataSource.sifDataSource = new clsFile().MDBPath();
        return true;
    }
    #endregion

    /// <summary>
        /// Loads and initializes window state
        /// </summary>
        private void MainForm_Load(object sender, System.EventArgs e)
    {
        if (AppUtils.PrintFunction == "1" && SelectTemplatePrint)
        {
            Visible = false;
        }

        /*
         * create the SIF database if AppDataSource.sifDataSource is null
         * close SpecPrint if the database could not be created
         */
        Cursor = Cursors.WaitCursor;

        if (AppDataSource.sifDataSource == null && !CreateSifDatabase())
        {
            endTheProgram = true;
            
            // stop the program from running by closing all open forms
            for (int i = Application.OpenForms.Count - 1; i >= 0; i--)
            {
                Application.OpenForms[i].BeginInvoke(new MethodInvoker(Application.OpenForms[i].Close));
            }
            return;
        }

        clsFile cfile = new clsFile();
        sifName = cfile.ActiveSifPath();
        int lastIndex = sifName.LastIndexOf(@"\");

        // remove the path and the extension to get the sif name
        sifName = sifName.Substring(lastIndex + 1);
        sifName = sifName.Substring(0, sifName.Length - 4);

        // hack: we need access to the embedded preview control, but it's private...
        // so we have to find it ourselves in the designer generated file...
        FindHideButton(ptspMain.Controls);

        // put application path in the registry for the installer
        using (RegistryKey key = Registry.CurrentUser.CreateSubKey(_regKey))
        {
            if (key != null)
            {
                key.SetValue("ApplicationPath", Application.ExecutablePath);
                _borland = key != null && key.GetValue("OEM") != null;
            }
        }

        // -- Getting all recent connections
        var _list = AppSettings.LoadList("recentconnections");

        // import recent connections from the registry
        if (_list.Count == 0)
        {
            var _subKey = "Software\\LanleVel\\ProjectSpecPrint5\\Recent Connection List";
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(_subKey))
            {
                if (key != null)
                {

                    string list = key.GetValue("MRU", string.Empty) as string;
                    foreach (var a in list.Split('\t'))
                    {
                        if ((a.Length > 0) && (!_list.Contains(a)))
                        {
                            _list.Add(a);
                        }
                    }
                    AppSettings.SaveList("recentconnections", _list, true);
                }
            }
        }

        // -- Loading Script with text
        // image, complete picture and item scripts are hard coded here
        script_Image = "' -- Image script start\r\nIf (ImageFile<> \"\" ) then\r\nBoundPictureField.Picture = ImageFile\r\nelse\r\nBoundPictureField.Picture = null\r\nend if\r\n'-- Image script end";
        script_Complete = "'-- complete ico script start\r\nif (CompletePicPath <>\"\" ) then\r\nCompletePicture.Picture = CompletePicPath\r\nelse\r\nCompletePicture.Picture = null\r\nend if\r\n'-- complete ico script end";
        script_Item_Header_OnFormat = "' -- Item script start\r\n_cnt = 1\r\n'-- Item script end";
        script_Item_Detail_OnFormat = "' -- Item script start\r\nItem.Text =  _cnt \r\n _cnt = _cnt + 1\r\n'-- Item script end";

        // read app state from registry and SpecPrint.ini
        _appConfig = new AppConfig(this);
        _appConfig.LoadAppState();
        SetDesignMode(true);

        // try to reload last report
        InitRecentFiles();



        int recnt = 0;
        if (_template != null)
        {
            recnt = AppSettings.CheckRecentFiles(AppGlobal.recentFiles, _template);
            if (recnt < 0)
            {
                AddRecentFile(_template);
                recnt++;
            }
        }

        // load design-time custom fields
        LoadCustomFields();

        UpdateUI();

        _designer.Select();
        try
        {
            if (AppUtils.PrintFunction == "3")
            {
                if (_loadOnStartUp)
                {
                    if (_recentFiles.Count > 0)
                    {
                        ReloadSelectedFile((string)_recentFiles[recnt], true);
                    }
                }
            }
            else if (AppUtils.PrintFunction == "2")
            {
                ReloadSelectedFile((string)_recentFiles[recnt], true);
                if (SelectTemplatePreview)
                {
                    DoPreview();
                }
                else if (SelectTemplatePrint)
                {
                    DoPreview();
                    DoPreviewPrint();
                    BeginInvoke(new MethodInvoker(Close));
                }
            }
            else
            {
                if (_recentFiles.Count > 0)
                {
                    ReloadSelectedFile((string)_recentFiles[recnt], true);
                    if (SelectTemplatePreview)
                    {
                        DoPreview();
                    }
                    else if (SelectTemplatePrint)
                    {
                        DoPreview();
                        DoPreviewPrint();
                        // closed once ShowDialog runs: under Mono a Close within Load disposes the form first
                        BeginInvoke(new MethodInvoker(Close));
                    }
                }
            }
        }
        catch (Exception ex)
        {
            AppUtils.Warn(ex.Message, "ProjectSpec Print");
        }

        Cursor = Cursors.Default;
    }

    /// <summary>
    /// Reloads selected report template
    /// </summary>
    private void ReloadSelectedFile(string fn, bool q)
    {
        OpenFileInternal(fn, q);
        if (!dtpReports.Visible)
        {
            dtpReports.Visible = true;
        }
    }

    /// <summary>
    /// Determines if this is a call from C1ReportDesigner,
    /// and if so activates a limited version of the application
    /// where the user can only edit one report template.
    /// </summary>
    private bool StartFromDesigner()
    {
        string[] args = Environment.GetCommandLineArgs();
        if (args.Length < 2 || !args[1].StartsWith("-design:"))
            return false;

        // activate special version of app
        _noFile = true;
        _dirty = false;
        rbtnExit.Visible = false;
        rbtnCancelAndExit.Visible = true;
        rbtnSaveAndExit.Visible = true;

        // open the report template
        string fileName = args[1].Substring(8);
        OpenFileInternal(fileName, true);

        // if we got a schema, and the report uses it, re-bind the report
        _htSchema = null;
        if (args.Length > 2 && args[2].StartsWith("-schema:"))
        {
            fileName = args[2].Substring(8);
            if (File.Exists(fileName))
            {
                try
                {
                    using (FileStream fs = new FileStream(fileName, FileMode.Open))
                    {
                        BinaryFormatter bf = new BinaryFormatter();
                        _htSchema = (Hashtable)bf.Deserialize(fs);
                    }
                }
                catch
                {
                    // silent failure
                }
            }
        }

        // activate the app window
        Activate();

        // update UI
        UpdateUI();

        // report template not found, exit
        if (_reportList.Items.Count == 0)
        {
            Visible = false;
            SaveTempFile(false);
            Close();
            return true;
        }

        // check if we have a schema for the recordset in this report
        C1.C1Report.DataSource ds = _designer.Report.DataSource;
        string connectionString = ds.ConnectionString;
        if (connectionString != null && connectionString.Length > 0 &&
            _htSchema != null && _htSchema.Contains(connectionString))
        {
            DataSet dsSchema = (DataSet)_htSchema[connectionString];
            string recordSource = ds.RecordSource;
            if (recordSource != null && recordSource.Length > 0 &&
                dsSchema.Tables.Contains(recordSource))
            {
                // rebind the report to the schema (it may have changed since last time)
                ds.Recordset = dsSchema.Tables[recordSource];
            }
        }

        // done
        return true;
    }

    /// <summary>
    /// Loads design-time custom fields from registry
    /// </summary>
    private void LoadCustomFields()
    {
        bool first = true;
        ArrayList cf = AppSettings.LoadList("customfields");
        foreach (string s in cf)
        {
            string[] part = s.Split(';');
            if (part.Length >= 2)
            {
                // get assemby and class names
                string asmName = part[0];
                string clsName = part[1];

                // try to create instance
                try
                {
                    // get assembly
                    Assembly asm = Assembly.LoadWithPartialName(asmName);
                    if (asm == null)
                    {
                        throw new ApplicationException(
                            string.Format("Custom field Assembly '{0}' (or one of its dependencies) not found.",
                            asmName));
                    }

                    // get instance of custom class
                    object field = asm.CreateInstance(clsName, true);
                    if (field == null)
                    {
                        throw new ApplicationException(
                            string.Format("Cannot instantiate class '{0}'.\r\n", clsName) +
                            "Check custom field class name in .settings file (it should include the namespace).");
                    }

                    // make sure this is actually a field
                    if (!field.GetType().IsSubclassOf(typeof(C1.C1Report.Field)))
                    {
                        throw new ApplicationException(
                            string.Format("Class '{0}' does not derive from C1Report.Field and cannot be used as a custom field.\r\n", clsName) +
                            "Check customfields entry in .settings file.");
                    }

                    // get field type
                    Type fieldType = field.GetType();

                    // get friendly name for tooltip...
                    string toolTip = fieldType.Name + " Field";
                    object[] desc = fieldType.GetCustomAttributes(typeof(DescriptionAttribute), false);
                    if (desc.Length > 0)
                    {
                        toolTip = ((DescriptionAttribute)desc[0]).Description;
                    }

                    // get image from assembly
                    Image image = AppUtils.LoadResourceImage(asm, fieldType.Name + ".bmp");
                    if (image == null)
                    {
                        image = AppUtils.LoadResourceImage(asm, fieldType.Name + ".png");
                        if (image == null)
                        {
                            image = s_CustomFieldImage;
                        }
                    }
                    else if (image is Bitmap)
                    {
                        ((Bitmap)image).MakeTransparent(Color.Red);
                    }

                    // create a button to add the new design control
                    if (first)
                    {
                        first = false;
                        rgFields.Items.Add(new RibbonSeparator());
                    }
                    RibbonButton rb = new RibbonButton();
                    rb.Tag = field;
                    rb.ToolTip = "Add " + toolTip;
                    rb.SmallImage = image;
                    rgFields.Items.Add(rb);
                }
                catch (Exception ex)
                {
                    AppUtils.Warn(ex.Message, "ProjectSpec Print");
                }
            }
        }
    }

    /// <summary>
    /// Prevents applications from losing their data when exiting.
    /// </summary>
    private void MainForm_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
    {
        // get out if program is ending
        if (endTheProgram)
        {
            return;
        }

        // if rendering, cancel and close later
        if (_state.PreviewRendering)
        {
            _reportRender.Cancel = true;
            _closeRequestedWhileRendering = true;
            e.Cancel = true;
            return;
        }

        // got any changes to save?
        if (_noFile)
        {
            if (_dirty)
            {
                DialogResult res = AppUtils.Ask("Would you like to save the changes you made to this report?", MessageBoxButtons.YesNoCancel, "ProjectSpec Print");
                switch (res)
                {
                    case DialogResult.Cancel:  // cancel
                        e.Cancel = true;
                        return;
                    case DialogResult.No: // loose
                        SaveTempFile(false);
                        return;
                    default: // save
                        break;
                }
            }
            SaveTempFile(true);
            return;
        }

        // if component is open, ask before exiting
        if (!DiscardChangesOK())
        {
            e.Cancel = true;
            return;
        }

        // If Print  
        if (AppUtils.PrintFunction == "3")
        {
            ArrayList _list = AppSettings.LoadList(AppGlobal.recentReports);

            // Review if some of the files do not exists anymore // 
            var cRecentBeginList = AppSettings.removeBadReports(_list);
            if (cRecentBeginList != null)
                _list = cRecentBeginList;


            // End - Review
            if (_saveRecentReport)
                AppUtils.AddRecentReports(_recentFiles[0] + "*" + _recentReport, _list);

            // Send message to the SIF//
            Window.closeSpecPrintWindow();
        }
        else if (AppUtils.PrintFunction == "2")
        {
            Window.closeSpecPrintWindow();
        }
    }
    /// <summary>
    /// Disposes of resources.
    /// </summary>
    private void MainForm_FormClosed(object sender, System.Windows.Forms.FormClosedEventArgs e)
    {
        // Send message to the SIF//
        if (endTheProgram)
        {
            Window.closeSpecPrintWindow();
            endTheProgram = false;
            this.Dispose();
            Visible = false;
            return;
        }
        _sifPath = "";
        _template = "";
        _recentReport = "";
        SelectTemplatePrint = false;
        SelectTemplatePreview = false;
        _appConfig.SaveAppState();
        components.Dispose();
        Dispose();
        Visible = false;
    }
    private void _timer_Tick(object sender, EventArgs e)
    {
        // update toolbars
        if (_timerUpdateNeeded)
        {
            _timerUpdateNeeded = false;
            UpdateUIPreviewStatusBar(true);
            UpdateUINavigation(false);
            UpdateUIPreviewTools(false);
            UpdateUIZoom(false);
        }

        // close the application if we had to cancel while rendering
        if (_closeRequestedWhileRendering && !_state.PreviewRendering)
        {
            _closeRequestedWhileRendering = false;
            BeginInvoke((MethodInvoker)delegate { Close(); });
        }
    }
    /// <summary>
    /// Searches the control tree for the preview's hide button and hides it.
    /// </summary>
    bool FindHideButton(Control.ControlCollection cc)
    {
        foreach (Control c in cc)
        {
            // is this the hide button?
            if (c is Button && c.Name == "m_btnHide")
            {
                c.Visible = false;
                return true;
            }

            // no, keep searching...
            if (FindHideButton(c.Controls))
            {
                return true;
            }
        }
        return false;
    }

    void UpdateFormCaption(bool designMode)
    {
        string ms;
        if (designMode)
        {
            ms = "Edit Template: ";
        }
        else
        {
            ms = "Preview Template: ";
        }

        // Validate inf the current data Type is Component
        if (_noFile)
        {
            ms += " - [Component]";
        }
        else if (TemplateFileName != string.Empty)
        {
            ms = ms + " - " + TemplateFileName;
        }

        // The report have been modify - [*]
        if (_dirty)
        {
            ms += " *";
        }
        Text = ms + " - [" + _recentReport + "]";
    }

    #region ** files

    string GetSifMasterTable(string connString)
    {
        string sifMasterTable = null;
        OleDbConnection conn = new OleDbConnection(connString);
        try
        {
            conn.Open();
            DataTable tbl = conn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, null);
            foreach (DataRow r in tbl.Rows)
            {
                string type = r["TABLE_TYPE"].ToString().ToUpper();
                if (type != "TABLE" && type != "VIEW" && type != "LINK")
                    continue;
                sifMasterTable = r["TABLE_NAME"].ToString();
                if (sifMasterTable == "SifMaster")
                    break;
            }
        }
        catch (Exception)
        {
        }
        finally
        {
            conn.Close();
        }
        return sifMasterTable;
    }

    private string DataConnect()
    {
        if (AppDataSource.sifDataSource == null)
            return "";
        return AppDataSource.DataConnection();
    }

    private void DoNewReport()
    {
        C1Report newrep = new C1Report();
        EnsureUniqueName(newrep);
        // set data source
        var _ds = DataConnect();
        if (_ds == "")
            return;
        
        newrep.DataSource.ConnectionString = _ds;
        newrep.DataSource.RecordSource = AppDataSource.RecordSource();
        
        Section hd;
        hd = newrep.Sections[SectionTypeEnum.Header];
        hd.Visible = true;
        hd.Height = 8 * 100;

        var fldCnt = newrep.DataSource.GetDBFieldList(true).Length;
        
        Section ph = newrep.Sections[SectionTypeEnum.PageHeader];
        ph.Visible = true;
        ph.Height = 5 * 100;
        Section det;
        det = newrep.Sections[SectionTypeEnum.Detail];
        det.Visible = true;
        det.Height = 12 * 100;
        if (do2Columns)
        {
            newrep.Layout.ColumnLayout = ColumnLayoutEnum.Across;
            newrep.Layout.Columns = 2;
        }
        else
        {
            newrep.Layout.ColumnLayout = ColumnLayoutEnum.Down;
            newrep.Layout.Columns = 1;
        }
        Section pf;
        pf = newrep.Sections[SectionTypeEnum.PageFooter];
        pf.Visible = true;
        pf.Height = 6 * 100;
        Section ft;
        ft = newrep.Sections[SectionTypeEnum.Footer];
        ft.Visible = true;
        ft.Height = 6 * 100;

        _reportList.Items.Add(new ReportItem(newrep));

        for (int i = 0; i < _reportList.Items.Count; i++)
        {
            if (_reportList.Items[i].ToString() == newrep.ReportName)
                _reportList.SelectedIndex = i;
        }
        _designer.AlignSelectedFields(C1.Win.C1ReportDesigner.AlignOperationEnum.Left);
        _designer.AlignSelectedFields(C1.Win.C1ReportDesigner.AlignOperationEnum.Top);
        _dirty = true;
        _new = true;

        // apply style...
        foreach (ReportStyle style in ReportStyle.StyleList)
        {
            if (style == null)
                continue;
            if (_designer != null && _designer.Report != null)
            {
                if (style.Name == "Example")
                {
                    _designer.UndoStack.SaveState();
                }
                style.Apply(_designer.Report);
                _designer.Invalidate();
                _defaultStyleName = style.Name;
                break;
            }
        }
        DoShowReportList();
    }
    #endregion
    #region ** implementation
    DialogResult Ask(string msg)
    {
        return AppUtils.Ask(msg, MessageBoxButtons.YesNo, "ProjectSpec Print");
    }
    void SetDesignMode(bool designMode)
    {
        // cancel render if switching tabs
        if (designMode && _reportRender.IsBusy)
        {
            _reportRender.Cancel = true;
            _reportDesignMode = true;
            return;
        }

        // set designer/preview visibility in the current document
        _reportDesignMode = designMode;

        // update UI
        UpdateUI();

        // keep track of last design or preview page shown
        if (_designer.Visible)
        {
            if (dtpReports.Visible)
                _lastDesignPage = dtpReports;
            else if (dtpFields.Visible)
                _lastDesignPage = dtpFields;
            else if (dtpGeneralFields.Visible)
                _lastDesignPage = dtpGeneralFields;
            else if (dtpPrice.Visible)
                _lastDesignPage = dtpPrice;
            else if (dtpTotal.Visible)
                _lastDesignPage = dtpTotal;
            else if (dtpProperties.Visible)
                _lastDesignPage = dtpProperties;
            _lastDesignTab = this.rbnMain.SelectedTab;
        }
        else
        {
            if (dtpPages.Visible)
                _lastPreviewPage = dtpPages;
            else if (dtpOutline.Visible)
                _lastPreviewPage = dtpOutline;
            else if (dtpPreviewFind.Visible)
                _lastPreviewPage = dtpPreviewFind;
        }

        // suspend layout, we'll activate the correct controls
        SuspendLayout();
        // prepare to move zoom slider from Preview/Zoom to Preview/Tools
        if (designMode)
        {
            rgZoom.Items.Remove(rbtnZoom);
            rgTools.Items.Add(rbtnZoom);
        }
        else
        {
            rgTools.Items.Remove(rbtnZoom);
            rgZoom.Items.Add(rbtnZoom);
        }

        // show/hide designer
        _designer.Visible = designMode;

        // update preview controls
        dtpReports.TabVisible = designMode;
        dtpFields.TabVisible = designMode;
        dtpGeneralFields.TabVisible = designMode;
        dtpPrice.TabVisible = designMode;
        dtpTotal.TabVisible = designMode;
        dtpProperties.TabVisible = designMode;

        // show/hide preview
        _preview.Visible = !designMode;

        // update preview controls
        dtpOutline.TabVisible = !designMode;
        dtpPages.TabVisible = !designMode;
        dtpPreviewFind.TabVisible = !designMode;

        // update ribbon tabs
        rtDesign.Visible = designMode;
        rtArrange.Visible = designMode;
        rtPageSetup.Visible = designMode;
        rtHome.Visible = designMode;
        rtPreview.Visible = !designMode;

        // done updating required stuff, restore layout
        ResumeLayout();

        // preview will be updated in tab change event

        // make sure we activate the right tab, and the right controls..
        if (designMode) // Edit Template
        {
            _preview.Document = null;
            if (_lastDesignPage == null)
            {
                dtpReports.Show();
            }
            else
            {
                _lastDesignPage.Show();
            }
            if (_lastDesignTab != null)
            {
                // activate last design tab
                rbnMain.SelectedTab = _lastDesignTab;
            }
            _designer_SelectionChanged(this, EventArgs.Empty);
        }
        else // Print Preview
        {
            if (_lastPreviewPage == null)
            {
                dtpPages.Show();
            }
            else
            {
                _lastPreviewPage.Show();
            }

            _preview.Document = null;
            if (_designer.Report != null)
                RenderPreview();
            // the ribbon and caption for the rendered pages
            UpdateUI();
        }
        ShowStatus();
        Update();
    }

    /// <summary>
    /// Checks whether an array of strings is equivalent to a list of ribbon items.
    /// </summary>
    bool IsItemsEqual(RibbonItemCollection items1, string[] items2)
    {
        if (items1.Count != items2.Length)
        {
            return false;
        }
        for (int i = 0; i < items2.Length; i++)
        {
            if (items1[i] is RibbonSeparator)
            {
                if (items2[i] != "-")
                    return false;
            }
            else if (items1[i] is RibbonButton)
            {
                if (items2[i] != ((RibbonButton)items1[i]).Text)
                    return false;
            }
            else
            {
                return false;
            }
        }
        return true;
    }

    #endregion

    #region UI Update

    void BeginUIUpdate()
    {
        _UIUpdateCounter++;

    }

    void EndUIUpdate()
    {
        _UIUpdateCounter--;
    }

    /// <summary>
    /// The entire UI visibility according to the current application state.
    /// </summary>
    void UpdateUI()
    {
        BeginUIUpdate();
        try
        {
            // app state determines design mode, application busy, etc
            UpdateState();

            // updating UI elements
            UpdateUIApplicationMenu(false);
            UpdateUIEdit(false);
            UpdateUIFont(false);
            UpdateUIData(false);
            UpdateUIFields(false);
            UpdateUITools(false);
            UpdateUIFormat(false);
            UpdateUIGrid(false);
            UpdateUIControlAlignment(false);
            UpdateUISize(false);
            UpdateUIPageSetup(false);
            UpdateUIPosition(false);
            UpdateUIPreviewPrint(false);
            UpdateUIZoom(false);
            UpdateUINavigation(false);
            UpdateUIPreviewTools(false);
            UpdateUIExport(false);
            UpdateUIPreviewStatusBar(false);
            UpdateCommands(false);
            UpdateFormCaption(_designer.Visible);
        }
        finally
        {
            EndUIUpdate();
        }
    }

    /// <summary>
    /// Updates the entire user interface and forces the property grid to refresh
    /// the row names in case the user is editing custom fields or labels.
    /// </summary>
    void FullUpdateUI()
    {
        // have to ignore evens while updating
        if (UIUpdating)
        {
            return;
        }

        // go get all the definitions of the design fields
        BeginUIUpdate();
        try
        {
            // refresh the properties editor: it doesn't do it, but it's important...
            _designer.Refresh();
            object[] selObjects = _propGrid.SelectedObjects;
            _propGrid.SelectedObject = null;
            _propGrid.SelectedObjects = selObjects;
        }
        finally
        {
            EndUIUpdate();
        }

        // now go update the whole UI
        UpdateUI();
    }

    void SetDirty()
    {
        _dirty = true;
        FullUpdateUI();
    }

    void UpdateDropDownField(RibbonMenu menu, string[] items)
    {
        if (items == null || items.Length == 0)
        {
            menu.Enabled = false;
        }
        else
        {
            menu.Enabled = true;
            if (!IsItemsEqual(menu.Items, items))
            {
                menu.Items.Clear();
                foreach (string txt in items)
                {
                    if (txt == "-")
                        menu.Items.Add(new RibbonSeparator());
                    else
                        menu.Items.Add(new RibbonButton(txt));
                }
            }
        }
    }

    bool TryGetAction(string s, out Action a)
    {
        try
        {
            a = _actions[(ActionTypeEnum)Enum.Parse(typeof(ActionTypeEnum), s, false)];
            return true;
        }
        catch
        {
            a = null;
            return false;
        }
    }

    void UpdateRibbonItems(System.Collections.IEnumerable items)
    {
        foreach (object obj in items)
        {
            // Is it a RibbonItem?
            RibbonItem ri = obj as RibbonItem;
            if (ri != null)
            {
                // Yes: is it an action item?
                string btag = ri.Tag as string;
                Action a;
                if (btag != null && TryGetAction(btag, out a))
                {
                    ri.Enabled = a.Enabled;
                    RibbonToggleButton tb = ri as RibbonToggleButton;
                    if (tb != null)
                    {
                        tb.Pressed = a.Pressed;
                    }
                    RibbonComboBox cb = ri as RibbonComboBox;
                    if (cb != null)
                    {
                        cb.Text = a.Text;
                    }
                    RibbonEditBox eb = ri as RibbonEditBox;
                    if (eb != null)
                    {
                        eb.Text = a.Text;
                    }
                    RibbonTrackBar tk = ri as RibbonTrackBar;
                    if (tk != null && tk.Value != a.Value)
                    {
                        // have to enclose in range because
                        // if value is out of range the track bar 
                        // will fire a valueChanged event...
                        tk.Value = Math.Min(Math.Max(a.Value, tk.Minimum), tk.Maximum);
                    }
                    RibbonLabel lb = ri as RibbonLabel;
                    if (lb != null)
                    {
                        lb.Text = a.Text;
                    }
                    RibbonColorPicker cp = ri as RibbonColorPicker;
                    if (cp != null)
                    {
                        cp.Color = a.Color;
                    }

                }
            }
        }
    }
    #endregion
}
#endregion
}
