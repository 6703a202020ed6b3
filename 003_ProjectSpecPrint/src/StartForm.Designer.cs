using System.ComponentModel;
using System.Windows.Forms;
namespace ProjectSpecPrint {
    public partial class StartForm {
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage Default;
        private System.Windows.Forms.TabPage Browse;
        private System.Windows.Forms.TabPage Recent;
        private System.Windows.Forms.Button Cancel;
        private System.Windows.Forms.Button Print;
        private System.Windows.Forms.Button Preview;
        private System.Windows.Forms.Button Edit;
        private System.Windows.Forms.ListBox DefaultTemplates;
        private System.Windows.Forms.ListBox defaultReports;
        private C1.Win.C1Sizer.C1Sizer	c1Sizer2;
        private System.Windows.Forms.Panel pnlDefaultReports;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Panel pnlDefaultTemplates;
        private System.Windows.Forms.Label label1;

        private System.Windows.Forms.ListView lstRecentTemplate;
        private ColumnHeader columnHeader1;
        private ColumnHeader columnHeader2;
        private C1.Win.C1Sizer.C1Sizer c1Sizer1;
        private Panel panel1;
        private Panel panel2;
        private StatusStrip statusStrip1;
        private ToolStripStatusLabel msg;
        private OpenFileDialog fileDlg;

        private ListView lstUserReport;
        private System.Windows.Forms.ToolTip toolTip1;
        private ColumnHeader columnHeader3;
        private ColumnHeader columnHeader4;
        private ListView lstUserTemplate;
        private ColumnHeader columnHeader6;
        private Label lblOpen;
        private Button SaveAsDefault;
        private C1.Win.C1Ribbon.C1Ribbon rbnMain;
        private C1.Win.C1Ribbon.RibbonApplicationMenu ramMain;
        private C1.Win.C1Ribbon.RibbonConfigToolBar ribbonConfigToolBar1;
        private C1.Win.C1Ribbon.RibbonQat ribbonQat1;
        private C1.Win.C1Ribbon.RibbonButton rbnOnlineHelp;
        private ContextMenuStrip contextMenuStrip_UserTemplate;
        private ToolStripMenuItem mnuDeleteUserTemplate;
        private ToolStripStatusLabel Item;
        private C1.Win.C1Ribbon.RibbonBottomToolBar ribbonBottomToolBar1;
        private C1.Win.C1Ribbon.RibbonTopToolBar ribbonTopToolBar1;

        /// <summary>
        /// 必要なデザイナー変数です。
        /// </summary>
        private IContainer components = null;

        /// <summary>
        /// 使用中のリソースをすべてクリーンアップします。
        /// </summary>
        /// <param name="disposing">マネージ リソースが破棄される場合 true、破棄されない場合は false です。</param>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    //Init
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(StartForm));
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.Default = new System.Windows.Forms.TabPage();
            this.c1Sizer2 = new C1.Win.C1Sizer.C1Sizer();
            this.pnlDefaultReports = new System.Windows.Forms.Panel();
            this.label2 = new System.Windows.Forms.Label();
            this.defaultReports = new System.Windows.Forms.ListBox();
            this.pnlDefaultTemplates = new System.Windows.Forms.Panel();
            this.label1 = new System.Windows.Forms.Label();
            this.DefaultTemplates = new System.Windows.Forms.ListBox();
            this.Browse = new System.Windows.Forms.TabPage();
            this.c1Sizer1 = new C1.Win.C1Sizer.C1Sizer();
            this.panel1 = new System.Windows.Forms.Panel();
            this.lstUserReport = new System.Windows.Forms.ListView();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.panel2 = new System.Windows.Forms.Panel();
            this.lstUserTemplate = new System.Windows.Forms.ListView();
            this.columnHeader6 = new System.Windows.Forms.ColumnHeader();
            this.Recent = new System.Windows.Forms.TabPage();
            this.lstRecentTemplate = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.contextMenuStrip_UserTemplate = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.Cancel = new System.Windows.Forms.Button();
            this.Print = new System.Windows.Forms.Button();
            this.Preview = new System.Windows.Forms.Button();
            this.Edit = new System.Windows.Forms.Button();
            this.printDialog = new System.Windows.Forms.PrintDialog();
            this._reportRender = new C1.C1Report.C1Report();
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.msg = new System.Windows.Forms.ToolStripStatusLabel();
            this.Item = new System.Windows.Forms.ToolStripStatusLabel();
            this.fileDlg = new System.Windows.Forms.OpenFileDialog();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.SaveAsDefault = new System.Windows.Forms.Button();
            this.rbnMain = new C1.Win.C1Ribbon.C1Ribbon();
            this.ribbonConfigToolBar1 = new C1.Win.C1Ribbon.RibbonConfigToolBar();
            this.rbnOnlineHelp = new C1.Win.C1Ribbon.RibbonButton();
            this.ribbonQat1 = new C1.Win.C1Ribbon.RibbonQat();
            this.ribbonTopToolBar1 = new C1.Win.C1Ribbon.RibbonTopToolBar();
            this.ribbonBottomToolBar1 = new C1.Win.C1Ribbon.RibbonBottomToolBar();
            this.lblOpen = new System.Windows.Forms.Label();
            this.ramMain = new C1.Win.C1Ribbon.RibbonApplicationMenu();
            this.mnuDeleteUserTemplate = new System.Windows.Forms.ToolStripMenuItem();
            this.tabControl1.SuspendLayout();
            this.Default.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.c1Sizer2)).BeginInit();
            this.c1Sizer2.SuspendLayout();
            this.pnlDefaultReports.SuspendLayout();
            this.pnlDefaultTemplates.SuspendLayout();
            this.Browse.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.c1Sizer1)).BeginInit();
            this.c1Sizer1.SuspendLayout();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.Recent.SuspendLayout();
            this.contextMenuStrip_UserTemplate.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this._reportRender)).BeginInit();
            this.statusStrip1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.rbnMain)).BeginInit();
            this.SuspendLayout();
            // 
            // tabControl1
            // 
            this.tabControl1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.tabControl1.Controls.Add(this.Default);
            this.tabControl1.Controls.Add(this.Browse);
            this.tabControl1.Controls.Add(this.Recent);
            this.tabControl1.Location = new System.Drawing.Point(-2, 46);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(623, 259);
            this.tabControl1.TabIndex = 0;
            this.tabControl1.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);
            this.tabControl1.MouseLeave += new System.EventHandler(this.tabControl1_MouseLeave);
            // 
            // Default
            // 
            this.Default.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.Default.Controls.Add(this.c1Sizer2);
            this.Default.Location = new System.Drawing.Point(4, 22);
            this.Default.Name = "Default";
            this.Default.Padding = new System.Windows.Forms.Padding(3);
            this.Default.Size = new System.Drawing.Size(615, 233);
            this.Default.TabIndex = 0;
            this.Default.Text = "Default Template";
            // 
            // c1Sizer2
            // 
            this.c1Sizer2.BackColor = System.Drawing.Color.FromArgb(234, 241, 250);
            // 
            // 
            // 
            this.c1Sizer2.Border.Color = System.Drawing.SystemColors.GradientActiveCaption;
            this.c1Sizer2.Border.Corners = new C1.Win.C1Sizer.Corners(3, 3, 3, 3);
            this.c1Sizer2.Border.Thickness = new System.Windows.Forms.Padding(1);
            this.c1Sizer2.Controls.Add(this.pnlDefaultReports);
            this.c1Sizer2.Controls.Add(this.pnlDefaultTemplates);
            this.c1Sizer2.Dock = System.Windows.Forms.DockStyle.Fill;
            // 
            // 
            // 
            this.c1Sizer2.Gradient.BackColor2 = System.Drawing.Color.Teal;
            this.c1Sizer2.GridDefinition = "95.5947136563877:True:False;	28.5714285714286:True:False;69.4581280788177:True:False" +
                ";";
            this.c1Sizer2.Location = new System.Drawing.Point(3, 3);
            this.c1Sizer2.Name = "c1Sizer2";
            this.c1Sizer2.Size = new System.Drawing.Size(609, 227);
            this.c1Sizer2.SplitterWidth = 2;
            this.c1Sizer2.TabIndex = 9;
            // 
            // pnlDefaultReports
            // 
            this.pnlDefaultReports.Controls.Add(this.label2);
            this.pnlDefaultReports.Controls.Add(this.defaultReports);
            this.pnlDefaultReports.Location = new System.Drawing.Point(181, 5);
            this.pnlDefaultReports.Name = "pnlDefaultReports";
            this.pnlDefaultReports.Size = new System.Drawing.Size(423, 217);
            this.pnlDefaultReports.TabIndex = 3;
            // 
            // label2
            // 
            this.label2.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.label2.Dock = System.Windows.Forms.DockStyle.Top;
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label2.Location = new System.Drawing.Point(0, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(423, 20);
            this.label2.TabIndex = 2;
            this.label2.Text = "Report Name";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // defaultReports
            // 
            this.defaultReports.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.defaultReports.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.defaultReports.FormattingEnabled = true;
            this.defaultReports.HorizontalScrollbar = true;
            this.defaultReports.Location = new System.Drawing.Point(0, 20);
            this.defaultReports.Name = "defaultReports";
            this.defaultReports.Size = new System.Drawing.Size(423, 197);
            this.defaultReports.Sorted = true;
            this.defaultReports.TabIndex = 1;
            this.defaultReports.SelectedIndexChanged += new System.EventHandler(this.defaultReports_SelectedIndexChanged);
            this.defaultReports.MouseDown += new System.Windows.Forms.MouseEventHandler(this.defaultReports_MouseDown);
            // 
            // pnlDefaultTemplates
            // 
            this.pnlDefaultTemplates.Controls.Add(this.label1);
            this.pnlDefaultTemplates.Controls.Add(this.DefaultTemplates);
            this.pnlDefaultTemplates.Location = new System.Drawing.Point(5, 5);
            this.pnlDefaultTemplates.Name = "pnlDefaultTemplates";
            this.pnlDefaultTemplates.Size = new System.Drawing.Size(174, 217);
            this.pnlDefaultTemplates.TabIndex = 2;
            // 
            // label1
            // 
            this.label1.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.label1.Dock = System.Windows.Forms.DockStyle.Top;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(174, 20);
            this.label1.TabIndex = 1;
            this.label1.Text = "Template Name";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // DefaultTemplates
            // 
            this.DefaultTemplates.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.DefaultTemplates.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.DefaultTemplates.FormattingEnabled = true;
            this.DefaultTemplates.Location = new System.Drawing.Point(0, 20);
            this.DefaultTemplates.Name = "DefaultTemplates";
            this.DefaultTemplates.Size = new System.Drawing.Size(174, 197);
            this.DefaultTemplates.Sorted = true;
            this.DefaultTemplates.TabIndex = 0;
            this.DefaultTemplates.SelectedIndexChanged += new System.EventHandler(this.DefaultTemplates_SelectedIndexChanged);
            this.DefaultTemplates.MouseDown += new System.Windows.Forms.MouseEventHandler(this.DefaultTemplates_MouseDown);
            // 
            // Browse
            // 
            this.Browse.BackColor = System.Drawing.SystemColors.Control;
            this.Browse.Controls.Add(this.lblOpen);
            this.Browse.Controls.Add(this.c1Sizer1);
            this.Browse.Location = new System.Drawing.Point(4, 22);
            this.Browse.Name = "Browse";
            this.Browse.Padding = new System.Windows.Forms.Padding(3);
            this.Browse.Size = new System.Drawing.Size(615, 233);
            this.Browse.TabIndex = 1;
            this.Browse.Text = "User Template";
            // 
            // c1Sizer1
            // 
            this.c1Sizer1.BackColor = System.Drawing.Color.FromArgb(234, 241, 250);
            // 
            // 
            // 
            this.c1Sizer1.Border.Color = System.Drawing.SystemColors.GradientActiveCaption;
            this.c1Sizer1.Border.Corners = new C1.Win.C1Sizer.Corners(3, 3, 3, 3);
            this.c1Sizer1.Border.Thickness = new System.Windows.Forms.Padding(1);
            this.c1Sizer1.Controls.Add(this.panel1);
            this.c1Sizer1.Controls.Add(this.panel2);
            this.c1Sizer1.Dock = System.Windows.Forms.DockStyle.Bottom;
            // 
            // 
            // 
            this.c1Sizer1.Gradient.BackColor2 = System.Drawing.Color.Teal;
            this.c1Sizer1.GridDefinition = "95.1219512195122:True:False;	25.615763546798:True:False;72.4137931034483:True:False" +
                ";";
            this.c1Sizer1.Location = new System.Drawing.Point(3, 25);
            this.c1Sizer1.Name = "c1Sizer1";
            this.c1Sizer1.Size = new System.Drawing.Size(609, 205);
            this.c1Sizer1.SplitterWidth = 2;
            this.c1Sizer1.TabIndex = 10;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.lstUserReport);
            this.panel1.Location = new System.Drawing.Point(163, 5);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(441, 195);
            this.panel1.TabIndex = 3;
            // 
            // lstUserReport
            // 
            this.lstUserReport.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader3,
            this.columnHeader4});
            this.lstUserReport.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.lstUserReport.FullRowSelect = true;
            this.lstUserReport.GridLines = true;
            this.lstUserReport.HideSelection = false;
            this.lstUserReport.Location = new System.Drawing.Point(0, -4);
            this.lstUserReport.MultiSelect = false;
            this.lstUserReport.Name = "lstUserReport";
            this.lstUserReport.Size = new System.Drawing.Size(441, 199);
            this.lstUserReport.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.lstUserReport.TabIndex = 3;
            this.lstUserReport.UseCompatibleStateImageBehavior = false;
            this.lstUserReport.View = System.Windows.Forms.View.Details;
            this.lstUserReport.SelectedIndexChanged += new System.EventHandler(this.lstUserReport_SelectedIndexChanged);
            this.lstUserReport.MouseHover += new System.EventHandler(this.lstUserReport_MouseHover);
            // 
            // columnHeader3
            // 
            this.columnHeader3.Text = "Report Name";
            this.columnHeader3.Width = 120;
            // 
            // columnHeader4
            // 
            this.columnHeader4.Text = "Source";
            this.columnHeader4.Width = 310;
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.lstUserTemplate);
            this.panel2.Location = new System.Drawing.Point(5, 5);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(156, 195);
            this.panel2.TabIndex = 2;
            // 
            // lstUserTemplate
            // 
            this.lstUserTemplate.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader6});
            this.lstUserTemplate.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.lstUserTemplate.FullRowSelect = true;
            this.lstUserTemplate.GridLines = true;
            this.lstUserTemplate.HideSelection = false;
            this.lstUserTemplate.Location = new System.Drawing.Point(0, -2);
            this.lstUserTemplate.MultiSelect = false;
            this.lstUserTemplate.Name = "lstUserTemplate";
            this.lstUserTemplate.Size = new System.Drawing.Size(156, 197);
            this.lstUserTemplate.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.lstUserTemplate.TabIndex = 2;
            this.toolTip1.SetToolTip(this.lstUserTemplate, "Check for saving as default.");
            this.lstUserTemplate.UseCompatibleStateImageBehavior = false;
            this.lstUserTemplate.View = System.Windows.Forms.View.Details;
            this.lstUserTemplate.SelectedIndexChanged += new System.EventHandler(this.lstUserTemplate_SelectedIndexChanged);
            this.lstUserTemplate.MouseDown += new System.Windows.Forms.MouseEventHandler(this.lstUserTemplate_MouseDown);
            // 
            // columnHeader6
            // 
            this.columnHeader6.Text = "Template Name";
            this.columnHeader6.Width = 149;
            // 
            // Recent
            // 
            this.Recent.BackColor = System.Drawing.SystemColors.Control;
            this.Recent.Controls.Add(this.lstRecentTemplate);
            this.Recent.Location = new System.Drawing.Point(4, 22);
            this.Recent.Name = "Recent";
            this.Recent.Padding = new System.Windows.Forms.Padding(3);
            this.Recent.Size = new System.Drawing.Size(615, 233);
            this.Recent.TabIndex = 2;
            this.Recent.Text = "Recent Report";
            // 
            // lstRecentTemplate
            // 
            this.lstRecentTemplate.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2});
            this.lstRecentTemplate.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lstRecentTemplate.FullRowSelect = true;
            this.lstRecentTemplate.GridLines = true;
            this.lstRecentTemplate.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lstRecentTemplate.HideSelection = false;
            this.lstRecentTemplate.Location = new System.Drawing.Point(3, 3);
            this.lstRecentTemplate.MultiSelect = false;
            this.lstRecentTemplate.Name = "lstRecentTemplate";
            this.lstRecentTemplate.Size = new System.Drawing.Size(609, 227);
            this.lstRecentTemplate.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.lstRecentTemplate.TabIndex = 0;
            this.lstRecentTemplate.UseCompatibleStateImageBehavior = false;
            this.lstRecentTemplate.View = System.Windows.Forms.View.Details;
            this.lstRecentTemplate.SelectedIndexChanged += new System.EventHandler(this.lstRecentTemplate_SelectedIndexChanged);
            this.lstRecentTemplate.MouseHover += new System.EventHandler(this.lstRecentTemplate_MouseHover);
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Name";
            this.columnHeader1.Width = 155;
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "Source";
            this.columnHeader2.Width = 449;
            // 
            // contextMenuStrip_UserTemplate
            // 

            this.contextMenuStrip_UserTemplate.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuDeleteUserTemplate});
            this.contextMenuStrip_UserTemplate.Name = "contextMenuStrip_UserTemplate";
            this.contextMenuStrip_UserTemplate.Size = new System.Drawing.Size(108, 26);
            this.contextMenuStrip_UserTemplate.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.contextMenuStrip_UserTemplate_ItemClicked);
            // 
            //Cancel Button
            // 
            this.Cancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.Cancel.Location = new System.Drawing.Point(545, 308);
            this.Cancel.Name = "Cancel";
            this.Cancel.Size = new System.Drawing.Size(60, 25);
            this.Cancel.TabIndex = 6;
            this.Cancel.Text = "Cancel";
            this.Cancel.UseVisualStyleBackColor = true;
            this.Cancel.Click += new System.EventHandler(this.Cancel_Click);
            // 
            //Print Button
            // 
            this.Print.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.Print.Location = new System.Drawing.Point(479, 308);
            this.Print.Name = "Print";
            this.Print.Size = new System.Drawing.Size(60, 25);
            this.Print.TabIndex = 5;
            this.Print.Text = "Print";
            this.Print.UseVisualStyleBackColor = true;
            this.Print.Click += new System.EventHandler(this.Print_Click);
            // 
            //Preview Button
            // 
            this.Preview.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.Preview.Location = new System.Drawing.Point(413, 308);
            this.Preview.Name = "Preview";
            this.Preview.Size = new System.Drawing.Size(60, 25);
            this.Preview.TabIndex = 4;
            this.Preview.Text = "Preview";
            this.Preview.UseVisualStyleBackColor = true;
            this.Preview.Click += new System.EventHandler(this.Preview_Click);
            // 
            // Edit Button
            // 
            this.Edit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.Edit.Location = new System.Drawing.Point(347, 308);
            this.Edit.Name = "Edit";
            this.Edit.Size = new System.Drawing.Size(60, 25);
            this.Edit.TabIndex = 8;
            this.Edit.Text = "Edit";
            this.Edit.UseVisualStyleBackColor = true;
            this.Edit.Click += new System.EventHandler(this.Edit_Click);
            // 
            // printDialog
            // 
            this.printDialog.UseEXDialog = true;
            // 
            // _reportRender
            // 
            this._reportRender.ReportDefinition = ((string)(resources.GetObject("_reportRender.ReportDefinition")));
            this._reportRender.ReportName = "";
            // 
            // statusStrip1
            // 
            this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.msg,
            this.Item});
            this.statusStrip1.Location = new System.Drawing.Point(0, 338);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Size = new System.Drawing.Size(619, 25);
            this.statusStrip1.SizingGrip = false;
            this.statusStrip1.TabIndex = 11;
            this.statusStrip1.Text = "statusStrip1";
            // 
            // msg
            // 
            this.msg.AutoSize = false;
            this.msg.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All;
            this.msg.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.msg.Name = "msg";
            this.msg.Size = new System.Drawing.Size(550, 20);
            this.msg.Text = "msg";
            this.msg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Item
            // 
            this.Item.AutoSize = false;
            this.Item.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All;
            this.Item.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.Item.Name = "Item";
            this.Item.Size = new System.Drawing.Size(70, 20);
            this.Item.Text = "0 Templates";
            this.Item.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.Item.ToolTipText = "Items";
            // 
            // fileDlg
            // 
            this.fileDlg.DefaultExt = "xml";
            this.fileDlg.Filter = "Report files (*.xml)|*.xml";
            this.fileDlg.InitialDirectory = "xml";
            this.fileDlg.Multiselect = true;
            this.fileDlg.Title = "Open report template file";
            // 
            // SaveAsDefault
            // 
            this.SaveAsDefault.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.SaveAsDefault.Cursor = System.Windows.Forms.Cursors.Hand;
            this.SaveAsDefault.Enabled = false;
            this.SaveAsDefault.Location = new System.Drawing.Point(5, 308);
            this.SaveAsDefault.Name = "SaveAsDefault";
            this.SaveAsDefault.Size = new System.Drawing.Size(98, 25);
            this.SaveAsDefault.TabIndex = 12;
            this.SaveAsDefault.Text = "Save As Default";
            this.SaveAsDefault.UseVisualStyleBackColor = true;
            this.SaveAsDefault.Click += new System.EventHandler(this.SaveAsDefault_Click);
            // 
            // rbnMain
            // 
            this.rbnMain.ApplicationMenuHolder = this.ramMain;
            this.rbnMain.AutoSizeElement = C1.Framework.AutoSizeElement.Width;
            this.rbnMain.BottomToolBarHolder = this.ribbonBottomToolBar1;
            this.rbnMain.ConfigToolBarHolder = this.ribbonConfigToolBar1;
            this.rbnMain.Location = new System.Drawing.Point(0, 0);
            this.rbnMain.MinimumHeight = 25;
            this.rbnMain.Name = "rbnMain";
            this.rbnMain.QatHolder = this.ribbonQat1;
            this.rbnMain.Size = new System.Drawing.Size(619, 47);
            this.rbnMain.TopToolBarHolder = this.ribbonTopToolBar1;
            // 
            // ribbonConfigToolBar1
            // 
            this.ribbonConfigToolBar1.Items.Add(this.rbnOnlineHelp);
            this.ribbonConfigToolBar1.Name = "ribbonConfigToolBar1";
            // 
            // ribbonQat1
            // 
            this.ribbonQat1.BelowRibbon = true;
            this.ribbonQat1.Name = "ribbonQat1";
            this.ribbonQat1.Visible = false;
            // 
            // ribbonTopToolBar1
            // 
            this.ribbonTopToolBar1.Name = "ribbonTopToolBar1";
            // 
            // ribbonBottomToolBar1
            // 
            this.ribbonBottomToolBar1.Name = "ribbonBottomToolBar1";
            // 
            // lblOpen
            // 
            this.lblOpen.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(192)))), ((int)(((byte)(255)))));
            this.lblOpen.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblOpen.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblOpen.ForeColor = System.Drawing.Color.Black;
            this.lblOpen.Image = ((System.Drawing.Image)(resources.GetObject("lblOpen.Image")));
            this.lblOpen.ImageAlign = System.Drawing.ContentAlignment.TopLeft;
            this.lblOpen.Location = new System.Drawing.Point(3, 3);
            this.lblOpen.Name = "lblOpen";
            this.lblOpen.Size = new System.Drawing.Size(609, 20);
            this.lblOpen.TabIndex = 11;
            this.lblOpen.Text = "       Open Template...";
            this.lblOpen.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.toolTip1.SetToolTip(this.lblOpen, "Open Templete");
            this.lblOpen.Click += new System.EventHandler(this.Open_Click);
            // 
            // Application Menu
            // 
            this.ramMain.Name = "ramMain";
            this.ramMain.SmallImage = ((System.Drawing.Image)(resources.GetObject("ramMain.SmallImage")));
            // 
            // Online Help Button
            // 
            this.rbnOnlineHelp.Name = "rbnOnlineHelp";
            this.rbnOnlineHelp.ShortcutKeys = System.Windows.Forms.Keys.F1;
            this.rbnOnlineHelp.SmallImage = ((System.Drawing.Image)(resources.GetObject("rbnOnlineHelp.SmallImage")));
            this.rbnOnlineHelp.ToolTip = "SpecPrint Help Topics - Get help using ProjectSpec Print...";
            this.rbnOnlineHelp.Click += new System.EventHandler(this.rbnOnlineHelp_Click);
            //
            //
            // mnuDeleteUserTemplate
            // 
            this.mnuDeleteUserTemplate.Image = ((System.Drawing.Image)(resources.GetObject("mnuDeleteUserTemplate.Image")));
            this.mnuDeleteUserTemplate.ImageTransparentColor = System.Drawing.Color.White;
            this.mnuDeleteUserTemplate.Name = "mnuDeleteUserTemplate";
            this.mnuDeleteUserTemplate.Size = new System.Drawing.Size(107, 22);
            this.mnuDeleteUserTemplate.Tag = "Delete";
            this.mnuDeleteUserTemplate.Text = "Delete";
            // 
            // StartForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(619, 363);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.SaveAsDefault);
            this.Controls.Add(this.statusStrip1);
            this.Controls.Add(this.Edit);
            this.Controls.Add(this.Cancel);
            this.Controls.Add(this.Print);
            this.Controls.Add(this.Preview);
            this.Controls.Add(this.rbnMain);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "StartForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "ProjectSpec Report Templates";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.StartForm_FormClosed);
            this.Load += new System.EventHandler(this.StartForm_Load);
            this.tabControl1.ResumeLayout(false);
            this.Default.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.c1Sizer2)).EndInit();
            this.c1Sizer2.ResumeLayout(false);
            this.pnlDefaultReports.ResumeLayout(false);
            this.pnlDefaultTemplates.ResumeLayout(false);
            this.Browse.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.c1Sizer1)).EndInit();
            this.c1Sizer1.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.Recent.ResumeLayout(false);
            this.contextMenuStrip_UserTemplate.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this._reportRender)).EndInit();
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.rbnMain)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private System.Windows.Forms.PrintDialog printDialog;
        private C1.C1Report.C1Report _reportRender;

    }
}
