/*
 * Builds MainForm's whole UI in code, keeps the form's state fields, and turns ribbon clicks into
 * commands. InitializeComponent creates the designer and preview pane, the left docking tab, the
 * ribbon and the status bar, then WireRibbonItems hooks every item once to RibbonItem_Click. Each
 * command item's Tag holds an ActionTypeEnum name; TryGetActionType reads it (or its parent's) and
 * RunAction calls the matching Do method, after which UpdateUI runs. The UpdateUI* methods read
 * AppState, filled by UpdateState, and write enabled, pressed, text, color and value settings into
 * the per-command Action table, which ShowActions or UpdateCommands push onto every item carrying
 * that tag.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Drawing.Text;
using System.Globalization;
using System.Windows.Forms;
using C1.C1Report;
using C1.Win.C1Command;
using C1.Win.C1Preview;
using C1.Win.C1ReportDesigner;
using C1.Win.C1Ribbon;
using ProjectSpecPrint.Util;

namespace ProjectSpecPrint
{
    /// <summary>
    /// MainForm's designer part: the controls, the state, the UI update and the ribbon's command
    /// dispatcher.
    /// </summary>
    public partial class MainForm
    {
        #region ** controls

        /// <summary>
        /// Owns the components disposed with the form: the tooltip and the report renderer are
        /// added to it, and Dispose releases it.
        /// </summary>
        private IContainer components;
        /// <summary>
        /// Report designer in the document panel; its field creation, selection, drop and value
        /// change events drive the form's handlers and SetDirty.
        /// </summary>
        private C1ReportDesigner _designer;
        /// <summary>
        /// Preview pane sharing the document panel with the designer; it starts hidden, and its
        /// document, page and zoom changes refill the page lists or set _timerUpdateNeeded.
        /// </summary>
        private C1PreviewPane _preview;
        private ReportList _reportList;
        private PropertyGrid _propGrid;
        /// <summary>
        /// Renderer whose report definition comes from the form's resources; UpdateState counts the
        /// form as rendering while it is busy.
        /// </summary>
        private C1Report _reportRender;
        private ToolTip toolTip1;
        /// <summary>
        /// Text search panel bound to _preview and shown on the Find page.
        /// </summary>
        private C1PreviewTextSearchPanel ptspMain;
        /// <summary>
        /// One entry per rendered page; selecting entry i moves the preview to page index i.
        /// </summary>
        private ListBox lstPages;
        /// <summary>
        /// Outline of the rendered report: a root node tagged 0 and one child per page tagged with
        /// its zero-based page index.
        /// </summary>
        private TreeView tvOutline;

        // field lists, one per field group
        private ListBox lstDetailPart, lstDetailShipping, lstDetailOptions, lstDetailTagging, lstDetailSpecial, lstDetailMiscellaneous;
        /// <summary>
        /// General Fields page lists, each inside a captioned GroupBox built by FieldList.
        /// </summary>
        private ListBox lstProjectInfo, lstSalesInfo, lstPurchaseOrder, lstShippingInfo, lstDates, lstPurchaseInfo, lstAdditionalCharge;
        private ListBox lstPriceList, lstZone, lstMargin, lstCustomerSell, lstDealerPurchase;
        private ListBox lstTotalPrice, lstTotalPercentage, lstTotalOption, lstTotalMiscellaneous;

        // docking tab and its pages
        private C1DockingTab dtMain;
        /// <summary>
        /// Pages of dtMain, added in this order by InitializeDockingTab; the last three serve the
        /// preview.
        /// </summary>
        private C1DockingTabPage dtpReports, dtpFields, dtpGeneralFields, dtpPrice, dtpTotal, dtpProperties;
        private C1DockingTabPage dtpPages, dtpOutline, dtpPreviewFind;

        // ribbon, application menu and status bar
        private C1Ribbon rbnMain;
        /// <summary>
        /// Application menu; its right pane starts with a caption and a separator, ahead of the
        /// recent files.
        /// </summary>
        private RibbonApplicationMenu ramMain;
        private C1StatusBar sbMain;
        /// <summary>
        /// Ribbon tabs; rtPreview starts hidden, as the form opens in design mode.
        /// </summary>
        private RibbonTab rtHome, rtDesign, rtArrange, rtPageSetup, rtPreview;
        /// <summary>
        /// rgTools holds rbtnZoom on the Design tab, rgZoom is the Preview tab's zoom group, and
        /// rgFields holds the field tools.
        /// </summary>
        private RibbonGroup rgZoom, rgTools, rgFields;
        /// <summary>
        /// Status bar zoom slider from 0 to 100; _zoomSliderScale turns a position into a zoom
        /// factor.
        /// </summary>
        private RibbonTrackBar rtbZoom;
        /// <summary>
        /// Zoom menu whose entries are the s_zoomLevels percentages.
        /// </summary>
        private RibbonMenu rbtnZoom;
        private RibbonComboBox rcbFontName, rcbFontSize;
        /// <summary>
        /// Page number box on the Preview tab; a committed value goes through
        /// RibbonItem_ChangeCommitted.
        /// </summary>
        private RibbonEditBox rebPageNo;
        private RibbonLabel rlblStatusBarText, rlblZoom, rlblSelectedReport, rlblSifName, rlblPageInfo;
        /// <summary>
        /// Render error button and its separator; the button's ToolTip holds the last preview error
        /// message, and ErrorToClipboard is enabled only while it is not empty.
        /// </summary>
        private RibbonSeparator rsepRenderError;
        /// <summary>
        /// rbtnSaveAndExit and rbtnCancelAndExit start hidden; UpdateCommands enables them, and
        /// disables Exit, when _noFile is set.
        /// </summary>
        private RibbonButton rbtnRenderError, rbtnExit, rbtnCancelAndExit, rbtnSaveAndExit;
        /// <summary>
        /// Preview tools; each shows pressed from the preview's mouse mode or from the Find page's
        /// visibility.
        /// </summary>
        private RibbonToggleButton rbtnHandTool, rbtnTextSelectTool, rbtnPreviewFind;
        private RibbonButton rbtnFontSizeDown, rbtnFontSizeUp;
        private RibbonToggleButton rbtnFontBold, rbtnFontItalic, rbtnFontUnderline;
        private RibbonToggleButton rbtnTextAlignLeft, rbtnTextAlignCenter, rbtnTextAlignRight, rbtnTextAlignJustify;
        /// <summary>
        /// Field tools that arm one kind of field; UpdateUIFields presses the armed one.
        /// </summary>
        private RibbonToggleButton rbtnFieldArrow, rbtnFieldUnboundPicture, rbtnFieldCalculated, rbtnFieldBarCode1, rbtnFieldLabel;
        private RibbonToggleButton rbtnFieldLine, rbtnFieldRectangle, rbtnFieldPageBreak, rbtnFieldGradient, rbtnItemNumber, rbtnRecordPerPage;
        /// <summary>
        /// Field tools with drop-downs that UpdateUIFields refills with data fields, other reports,
        /// picture choices or common fields.
        /// </summary>
        private RibbonMenu rbtnFieldDataField, rbtnFieldBarCode, rbtnFieldBoundPicture, rbtnFieldCheckBox, rbtnFieldSubReport, rbtnFieldRtf, rbtnFieldCommonCalculated;
        /// <summary>
        /// Text and fill color pickers; the fill picker starts white.
        /// </summary>
        private RibbonColorPicker rbtnTextColor, rbtnFillColor;
        /// <summary>
        /// Back and Forward split buttons; their drop-downs list view history entries whose Tag is
        /// a ViewHistoryItem.
        /// </summary>
        private RibbonSplitButton rbtnPreviousView, rbtnNextView;

        #endregion

        #region ** state

        /// <summary>
        /// Twips: at 1440 per inch, 1800 is 1.25 inches wide and 300 about 0.21 inch high.
        /// </summary>
        const int cDropFieldWidth = 1800;   // size of a field dropped from a field list (twips)
        const int cDropFieldHeight = 300;

        string _sifPath, _template, _recentReport, sifName, _createInfo;
        // twelve entries; ExportReport matches the one-based filter index against this order
        string _exportFilter =
            "Paged HTML (*.htm)|*.htm|Drill-Down HTML (*.htm)|*.htm|Plain HTML (*.htm)|*.htm|PDF (*.pdf)|*.pdf|" +
            "Text (*.txt)|*.txt|RTF (*.rtf)|*.rtf|RTF Labels (*.rtf)|*.rtf|Microsoft Excel (*.xls)|*.xls|" +
            "Microsoft Excel OpenXML (*.xlsx)|*.xlsx|TIFF (*.tif)|*.tif|Paged Text (*.txt)|*.txt|Metafile (*.emf)|*.emf";
        // field names the picture scripts refer to (FieldWrapper.Create tests them too)
        string _Complete = "CompletePicture";
        string _BoundPictureField = "BoundPictureField";
        string script_Image, script_Complete, script_Item_Header_OnFormat, script_Item_Detail_OnFormat;
        bool SelectTemplatePrint, SelectTemplatePreview, endTheProgram;
        bool _borland, _noFile, _dirty, _new, _saveRecentReport, _closeRequestedWhileRendering, _timerUpdateNeeded, _isPreviewRendering;
        bool do2Columns, _DragDetailField, _useFieldWrappers = true, _dragSource;
        internal bool _autoSave;
        /// <summary>
        /// Start at -1, outside any list index.
        /// </summary>
        int _UIUpdateCounter, _downIndex = -1, _fieldsIndexDown = -1;
        Point _downPoint, _fieldsPointDown;
        /// <summary>
        /// Turns slider positions into zoom factors; while null, SliderToZoom keeps the current
        /// zoom.
        /// </summary>
        ZoomSliderScale _zoomSliderScale;
        Font DefaultAppFont;
        C1DockingTabPage _lastPreviewPage, _lastDesignPage;
        RibbonTab _lastDesignTab;
        /// <summary>
        /// Stopped, disposed and cleared by Dispose.
        /// </summary>
        System.Windows.Forms.Timer _timer;
        AppConfig _appConfig;
        ArrayList _recentFiles = new ArrayList();
        Hashtable _htSchema;
        /// <summary>
        /// Snapshot refreshed by UpdateState and read by every UpdateUI* method.
        /// </summary>
        AppState _state = new AppState();
        // the data fields of the designed report, kept until its data source changes
        string _fieldListKey;
        /// <summary>
        /// Starts empty so DataFieldList has a value to return before any read succeeds.
        /// </summary>
        string[] _fieldList = new string[0];
        /// <summary>
        /// Items already hooked to RibbonItem_Click; HashSet.Add returns false for a repeat, so
        /// WireRibbonItems can run any number of times without hooking an item twice.
        /// </summary>
        readonly HashSet<RibbonItem> _wiredItems = new HashSet<RibbonItem>();

        /// <summary>
        /// What the UI shows, taken from the designer, the preview and the renderer by UpdateState.
        /// </summary>
        internal class AppState
        {
            /// <summary>
            /// true until the preview takes over; Designing also needs PreviewRendering to be
            /// false.
            /// </summary>
            public bool DesignMode = true;
            /// <summary>
            /// Set when the form marks a render or the renderer is busy.
            /// </summary>
            public bool PreviewRendering;
            public C1Report Report;
            /// <summary>
            /// UpdateState replaces a null selection with an empty array, so Length can be read
            /// without a null test.
            /// </summary>
            public Field[] Fields = new Field[0];
            /// <summary>
            /// PageIndex is -1 when there are no pages, otherwise 0 to PageCount - 1.
            /// </summary>
            public int PageCount, PageIndex;
            /// <summary>
            /// First selected field, the one the font and alignment buttons show; null when nothing
            /// is selected.
            /// </summary>
            public Field Field { get { return Fields.Length > 0 ? Fields[0] : null; } }
        }

        /// <summary>
        /// The ribbon's commands. A ribbon item's Tag holds one of these names.
        /// </summary>
        internal enum ActionTypeEnum
        {
            // application menu
            New, Open, Save, SaveAs, Close, ReportInfo, Options, HelpContents, About, Exit, SaveAndExit, CancelAndExit,
            // home
            CutFields, CopyFields, PasteFields, DeleteFields, Undo, Redo, NewReport, CutReport, CopyReport, PasteReport, DeleteReport,
            /// <summary>
            /// FontName and FontSize come from combo boxes and are handled through ChangeCommitted;
            /// RunAction has no case for them.
            /// </summary>
            FontName, FontSize, FontSizeUp, FontSizeDown, FontBold, FontItalic, FontUnderline, TextColor, FillColor,
            TextAlignLeft, TextAlignCenter, TextAlignRight, TextAlignJustify,
            // design
            FieldArrow, FieldLabel, FieldDataField, FieldCalculated, FieldCommonCalculated, FieldUnboundPicture, FieldBoundPicture,
            FieldCheckBox, FieldRtf, FieldSubReport, FieldBarCode, FieldBarCode1, FieldLine, FieldRectangle, FieldPageBreak,
            /// <summary>
            /// Zoom tags both the Design tab menu and its entries; RunAction changes the zoom only
            /// for an entry whose parent is rbtnZoom.
            /// </summary>
            FieldGradient, ItemNumber, RecordPerPage, ShowPropertyGrid, Preview, Zoom,
            // arrange
            AlignLeft, AlignRight, AlignTop, AlignBottom, SameWidth, SameHeight, SameSize, BringToFront, SendToBack, ShowGrid, SnapToGrid,
            // page setup
            Portrait, Landscape, PaperSize, Columns,
            // preview
            PreviewPrint, ClosePreview, FirstPage, PreviousPage, NextPage, LastPage, PageNo, PreviousView, NextView,
            /// <summary>
            /// Tags are matched by member name, so renaming a member renames the Tag of every item
            /// built with it; the export menu entries, however, build their Tag from the literal
            /// text PreviewExport.
            /// </summary>
            HandTool, TextSelectTool, PreviewFind, PreviewExport, ExportReport, ErrorToClipboard,
            // status bar
            SelectedReport, SifName, ZoomLabel, ZoomSlider, PageInfo
        }

        /// <summary>
        /// The state of one command, shown on every ribbon item tagged with it.
        /// </summary>
        internal class Action
        {
            /// <summary>
            /// A new command starts enabled, unpressed, with empty text and no color.
            /// </summary>
            public bool Enabled = true;
            public bool Pressed;
            public string Text = string.Empty;
            /// <summary>
            /// Holds the zoom slider's position.
            /// </summary>
            public int Value;
            /// <summary>
            /// Color.Empty until an UpdateUI method sets one; UpdateUIFont falls back to black or
            /// white while it is empty.
            /// </summary>
            public Color Color = Color.Empty;
        }

        /// <summary>
        /// The commands' states, one per ActionTypeEnum value, made when first asked for.
        /// </summary>
        internal class Actions
        {
            readonly Dictionary<ActionTypeEnum, Action> _items = new Dictionary<ActionTypeEnum, Action>();

            /// <summary>
            /// Never returns null: an unknown type gets a default Action that is stored for later
            /// calls, so setting a member on the result changes the shared state every item with
            /// that tag shows.
            /// </summary>
            public Action this[ActionTypeEnum type]
            {
                get
                {
                    Action a;
                    if (!_items.TryGetValue(type, out a))
                    {
                        a = new Action();
                        _items[type] = a;
                    }
                    return a;
                }
            }
        }

        /// <summary>
        /// Field tools whose pressed state follows the armed tool; FieldArrow is left out because
        /// it is pressed exactly when no tool is armed.
        /// </summary>
        static readonly ActionTypeEnum[] s_fieldActions =
        {
            ActionTypeEnum.FieldLabel, ActionTypeEnum.FieldDataField, ActionTypeEnum.FieldCalculated, ActionTypeEnum.FieldCommonCalculated,
            ActionTypeEnum.FieldUnboundPicture, ActionTypeEnum.FieldBoundPicture, ActionTypeEnum.FieldCheckBox, ActionTypeEnum.FieldRtf,
            ActionTypeEnum.FieldSubReport, ActionTypeEnum.FieldBarCode, ActionTypeEnum.FieldBarCode1, ActionTypeEnum.FieldLine,
            ActionTypeEnum.FieldRectangle, ActionTypeEnum.FieldPageBreak, ActionTypeEnum.FieldGradient, ActionTypeEnum.ItemNumber,
            ActionTypeEnum.RecordPerPage
        };
        /// <summary>
        /// RunAction strips the % and divides by 100: "125%" gives a zoom of 1.25.
        /// </summary>
        static readonly string[] s_zoomLevels = { "25%", "50%", "75%", "100%", "125%", "150%", "200%", "300%", "400%" };
        /// <summary>
        /// Each must be a PaperKind member name, since RunAction parses the entry text with
        /// Enum.Parse.
        /// </summary>
        static readonly string[] s_paperSizes = { "Letter", "Legal", "A4", "A3", "Executive", "Tabloid" };

        #endregion

        #region ** InitializeComponent

        /// <summary>
        /// Builds every control in code. The fill panel is added first and the ribbon last;
        /// WinForms docks the last-added control first, so the ribbon takes the top, the status bar
        /// the bottom, dtMain and then the splitter the left, and the panel fills what remains.
        /// WireRibbonItems runs only after the ribbon and status bar are built, since it walks
        /// their items.
        /// </summary>
        private void InitializeComponent()
        {
            components = new Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(MainForm));
            toolTip1 = new ToolTip(components);
            SuspendLayout();

            // report renderer used by the preview
            _reportRender = new C1Report();
            _reportRender.ReportDefinition = (string)resources.GetObject("_reportRender.ReportDefinition");
            components.Add(_reportRender);

            // designer and preview share the client area; one of them is visible
            _designer = new C1ReportDesigner();
            _designer.Name = "_designer";
            _designer.Dock = DockStyle.Fill;
            _designer.CreateField += new CreateFieldEventHandler(_designer_CreateField);
            _designer.SelectionChanged += new EventHandler(_designer_SelectionChanged);
            _designer.DragDrop += new DragEventHandler(_designer_DragDrop);
            _designer.ValueChanged += delegate { SetDirty(); };
            _preview = new C1PreviewPane();
            _preview.Name = "_preview";
            _preview.Dock = DockStyle.Fill;
            _preview.Visible = false;
            _preview.DocumentChanged += delegate { FillPreviewPages(); _timerUpdateNeeded = true; };
            _preview.StartPageIdxChanged += delegate { _timerUpdateNeeded = true; };
            _preview.ZoomChanged += delegate { _timerUpdateNeeded = true; };
            Panel pnlDocument = new Panel();
            pnlDocument.Dock = DockStyle.Fill;
            pnlDocument.Controls.Add(_designer);
            pnlDocument.Controls.Add(_preview);

            InitializeDockingTab();
            Splitter splitter = new Splitter();
            splitter.Dock = DockStyle.Left;

            InitializeRibbon(resources);
            InitializeStatusBar();

            // form
            AllowDrop = true;
            ClientSize = new Size(1200, 800);
            Icon = (Icon)resources.GetObject("$this.Icon");
            Name = "MainForm";
            StartPosition = FormStartPosition.Manual;
            Text = "ProjectSpec Print";
            Controls.Add(pnlDocument);
            Controls.Add(splitter);
            Controls.Add(dtMain);
            Controls.Add(sbMain);
            Controls.Add(rbnMain);
            Load += new EventHandler(MainForm_Load);
            FormClosing += new FormClosingEventHandler(MainForm_FormClosing);
            FormClosed += new FormClosedEventHandler(MainForm_FormClosed);
            WireRibbonItems();
            ResumeLayout(false);
            PerformLayout();
        }

        /// <summary>
        /// The docking tab at the left: Reports, the field lists, Properties, and the preview's
        /// Pages, Outline and Find pages.
        /// </summary>
        void InitializeDockingTab()
        {
            // Docked left, 280 pixels wide, Multiline so the nine page tabs wrap into rows.
            dtMain = new C1DockingTab();
            dtMain.Name = "dtMain";
            dtMain.Dock = DockStyle.Left;
            dtMain.Width = 280;
            dtMain.Multiline = true;

            // Report list; its selection, double-click, label edit, drag and mouse events go to
            // the form's handlers.
            _reportList = new ReportList();
            _reportList.Name = "_reportList";
            _reportList.Dock = DockStyle.Fill;
            _reportList.SelectedIndexChanged += new EventHandler(_reportList_SelectedIndexChanged);
            _reportList.DoubleClick += new EventHandler(_reportList_DoubleClick);
            _reportList.AfterLabelEdit += new LabelEditEventHandler(_reportList_AfterLabelEdit);
            _reportList.DragDrop += new DragEventHandler(_reportList_DragDrop);
            _reportList.DragOver += new DragEventHandler(_reportList_DragOver);
            _reportList.MouseDown += new MouseEventHandler(_reportList_MouseDown);
            _reportList.MouseMove += new MouseEventHandler(_reportList_MouseMove);
            dtpReports = NewPage("dtpReports", "Reports", _reportList);

            // Each page stacks its field lists with FieldLists; every out argument stores the new
            // ListBox in its field.
            dtpFields = NewPage("dtpFields", "Fields", FieldLists(
                FieldList(out lstDetailPart, "Part", lbField_MouseDown, lbField_MouseMove),
                FieldList(out lstDetailShipping, "Shipping", lstDetailShipping_MouseDown, lstDetailShipping_MouseMove),
                FieldList(out lstDetailOptions, "Options", lstDetailOptions_MouseDown, lstDetailOptions_MouseMove),
                FieldList(out lstDetailTagging, "Tagging", lstDetailTagging_MouseDown, lstDetailTagging_MouseMove),
                FieldList(out lstDetailSpecial, "Special", lstDetailSpecial_MouseDown, lstDetailSpecial_MouseMove),
                FieldList(out lstDetailMiscellaneous, "Miscellaneous", lstDetailMiscellaneous_MouseDown, lstDetailMiscellaneous_MouseMove)));
            dtpGeneralFields = NewPage("dtpGeneralFields", "General Fields", FieldLists(
                FieldList(out lstProjectInfo, "Project Information", lbGeneralFields_MouseDown, lbGeneralFields_MouseMove),
                FieldList(out lstSalesInfo, "Sales Information", lstSalesInfo_MouseDown, lstSalesInfo_MouseMove),
                FieldList(out lstPurchaseOrder, "Purchase Order", lstPurchaseOrder_MouseDown, lstPurchaseOrder_MouseMove),
                FieldList(out lstShippingInfo, "Shipping Information", lstShippingInfo_MouseDown, lstShippingInfo_MouseMove),
                FieldList(out lstDates, "Dates", lstDates_MouseDown, lstDates_MouseMove),
                FieldList(out lstPurchaseInfo, "Purchase Information", lstPurchaseInfo_MouseDown, lstPurchaseInfo_MouseMove),
                FieldList(out lstAdditionalCharge, "Additional Charges", lstAdditionalCharge_MouseDown, lstAdditionalCharge_MouseMove)));
            dtpPrice = NewPage("dtpPrice", "Price", FieldLists(
                FieldList(out lstPriceList, "List Price", lstPrice_MouseDown, lstPrice_MouseMove),
                FieldList(out lstZone, "Zone", lstZone_MouseDown, lstZone_MouseMove),
                FieldList(out lstMargin, "Margin", lstMargin_MouseDown, lstMargin_MouseMove),
                FieldList(out lstCustomerSell, "Customer Sell", lstCustomerSell_MouseDown, lstCustomerSell_MouseMove),
                FieldList(out lstDealerPurchase, "Dealer Purchase", lstDealerPurchase_MouseDown, lstDealerPurchase_MouseMove)));
            dtpTotal = NewPage("dtpTotal", "Total", FieldLists(
                FieldList(out lstTotalPrice, "Total Price", lstTotalPrice_MouseDown, lstTotalPrice_MouseMove),
                FieldList(out lstTotalPercentage, "Total Percentage", lstTotalPercentage_MouseDown, lstTotalPercentage_MouseMove),
                FieldList(out lstTotalOption, "Total Options", lstTotalOption_MouseDown, lstTotalOption_MouseMove),
                FieldList(out lstTotalMiscellaneous, "Total Miscellaneous", lstTotalMiscellaneous_MouseDown, lstTotalMiscellaneous_MouseMove)));

            _propGrid = new PropertyGrid();
            _propGrid.Name = "_propGrid";
            _propGrid.Dock = DockStyle.Fill;
            _propGrid.ToolbarVisible = true;
            // an edited property changes the report: mark it and redraw the designer
            _propGrid.PropertyValueChanged += delegate { SetDirty(); };
            dtpProperties = NewPage("dtpProperties", "Properties", _propGrid);

            // preview pages: a page list, an outline (report and its pages) and the text search
            lstPages = new ListBox();
            // IntegralHeight off lets the list fill its page exactly instead of shrinking to whole
            // rows.
            lstPages.Dock = DockStyle.Fill;
            lstPages.IntegralHeight = false;
            // SelectedIndex is -1 while the list has no selection, and the test keeps that value
            // from reaching StartPageIdx.
            lstPages.SelectedIndexChanged += delegate { if (lstPages.SelectedIndex >= 0) _preview.StartPageIdx = lstPages.SelectedIndex; };
            dtpPages = NewPage("dtpPages", "Pages", lstPages);
            tvOutline = new TreeView();
            tvOutline.Dock = DockStyle.Fill;
            // Only nodes tagged with an int navigate; FillPreviewPages tags the root 0 and each
            // page node with its index.
            tvOutline.AfterSelect += delegate(object s, TreeViewEventArgs e) { if (e.Node.Tag is int) _preview.StartPageIdx = (int)e.Node.Tag; };
            dtpOutline = NewPage("dtpOutline", "Outline", tvOutline);
            ptspMain = new C1PreviewTextSearchPanel();
            ptspMain.Name = "ptspMain";
            ptspMain.Dock = DockStyle.Fill;
            // Binding the panel to _preview lets its search work on the rendered document.
            ptspMain.PreviewPane = _preview;
            dtpPreviewFind = NewPage("dtpPreviewFind", "Find", ptspMain);

            // The order here is the order of the tabs on screen.
            dtMain.Controls.AddRange(new Control[] { dtpReports, dtpFields, dtpGeneralFields, dtpPrice, dtpTotal, dtpProperties, dtpPages, dtpOutline, dtpPreviewFind });
        }

        /// <summary>
        /// Wraps one control in a named, captioned docking page.
        /// </summary>
        static C1DockingTabPage NewPage(string name, string text, Control content)
        {
            C1DockingTabPage page = new C1DockingTabPage();
            page.Name = name;
            page.Text = text;
            page.Controls.Add(content);
            return page;
        }

        /// <summary>
        /// A field list captioned by its group, with its press and drag handlers.
        /// </summary>
        static GroupBox FieldList(out ListBox list, string caption, MouseEventHandler mouseDown, MouseEventHandler mouseMove)
        {
            // The name drops the caption's spaces: "Project Information" gives
            // lstProjectInformation.
            list = new ListBox();
            list.Name = "lst" + caption.Replace(" ", "");
            list.Dock = DockStyle.Fill;
            list.IntegralHeight = false;
            list.MouseDown += mouseDown;
            list.MouseMove += mouseMove;
            // The GroupBox shows the caption around the list and fills its table cell.
            GroupBox box = new GroupBox();
            box.Text = caption;
            box.Dock = DockStyle.Fill;
            box.Controls.Add(list);
            return box;
        }

        /// <summary>
        /// The field lists of one page, stacked in rows of equal height.
        /// </summary>
        static Control FieldLists(params GroupBox[] boxes)
        {
            // One column with one row per box.
            TableLayoutPanel table = new TableLayoutPanel();
            table.Dock = DockStyle.Fill;
            table.ColumnCount = 1;
            table.RowCount = boxes.Length;
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            for (int i = 0; i < boxes.Length; i++)
            {
                // Each row gets an equal share: six boxes get 100/6, about 16.7 percent each.
                table.RowStyles.Add(new RowStyle(SizeType.Percent, 100f / boxes.Length));
                table.Controls.Add(boxes[i], 0, i);
            }
            return table;
        }

        /// <summary>
        /// The ribbon: the application menu and the Home, Design, Arrange, Page Setup and Preview
        /// tabs. Every command item's Tag names its ActionTypeEnum value.
        /// </summary>
        void InitializeRibbon(ComponentResourceManager resources)
        {
            // BeginInit and EndInit bracket the ribbon's setup.
            rbnMain = new C1Ribbon();
            rbnMain.Name = "rbnMain";
            rbnMain.BeginInit();

            // application menu; the right pane starts with a caption and a separator, then the recent files
            ramMain = new RibbonApplicationMenu();
            ramMain.Name = "ramMain";
            ramMain.Text = "File";
            ramMain.SmallImage = (Image)resources.GetObject("ramMain.SmallImage");
            // Refreshes the menu commands' states as the menu opens and shows them at once.
            ramMain.DropDown += delegate { UpdateUIApplicationMenu(true); };
            rbtnExit = Btn("rbtnExit", "Exit", ActionTypeEnum.Exit, "Close ProjectSpec Print");
            rbtnSaveAndExit = Btn("rbtnSaveAndExit", "Save and Exit", ActionTypeEnum.SaveAndExit, "Save the template and close");
            rbtnCancelAndExit = Btn("rbtnCancelAndExit", "Cancel and Exit", ActionTypeEnum.CancelAndExit, "Close without saving the template");
            // Hidden at start; they form the exit pair for _noFile sessions.
            rbtnSaveAndExit.Visible = false;
            rbtnCancelAndExit.Visible = false;
            ramMain.Items.AddRange(new RibbonItem[]
            {
                Btn("rbtnNew", "New", ActionTypeEnum.New, "Start a new template", Keys.Control | Keys.N),
                Btn("rbtnOpen", "Open...", ActionTypeEnum.Open, "Open a template file", Keys.Control | Keys.O),
                Btn("rbtnSave", "Save", ActionTypeEnum.Save, "Save the template", Keys.Control | Keys.S),
                Btn("rbtnSaveAs", "Save As...", ActionTypeEnum.SaveAs, "Save the template under a new name"),
                new RibbonSeparator(),
                Btn("rbtnReportInfo", "Report Info...", ActionTypeEnum.ReportInfo, "Edit the report's title, author and subject"),
                Btn("rbtnOptions", "Options...", ActionTypeEnum.Options, "Designer and application options"),
                Btn("rbtnClose", "Close", ActionTypeEnum.Close, "Close the template"),
                new RibbonSeparator(),
                Btn("rbtnHelpContents", "Help", ActionTypeEnum.HelpContents, "Show the help contents", Keys.F1),
                Btn("rbtnAbout", "About...", ActionTypeEnum.About, "About ProjectSpec Print"),
                new RibbonSeparator(),
                rbtnExit, rbtnSaveAndExit, rbtnCancelAndExit
            });
            RibbonLabel recentCaption = new RibbonLabel();
            recentCaption.Text = "Recent Templates";
            ramMain.RightPaneItems.Add(recentCaption);
            ramMain.RightPaneItems.Add(new RibbonSeparator());
            rbnMain.ApplicationMenuHolder = ramMain;

            // Home
            rcbFontName = new RibbonComboBox();
            // Tagged sets name, command tag and tooltip and returns the same object, so the box
            // keeps its type.
            Tagged(rcbFontName, "rcbFontName", ActionTypeEnum.FontName, "Font name");
            rcbFontName.TextAreaWidth = 140;
            // One entry per installed font family; the collection is disposed once the list is
            // filled.
            using (InstalledFontCollection fonts = new InstalledFontCollection())
            {
                foreach (FontFamily ff in fonts.Families)
                    rcbFontName.Items.Add(new RibbonButton(ff.Name));
            }
            // A font is applied through ChangeCommitted; RibbonItem_Click ignores clicks on this
            // box's entries.
            rcbFontName.ChangeCommitted += new EventHandler(RibbonItem_ChangeCommitted);
            rcbFontSize = new RibbonComboBox();
            Tagged(rcbFontSize, "rcbFontSize", ActionTypeEnum.FontSize, "Font size");
            rcbFontSize.TextAreaWidth = 50;
            rcbFontSize.ChangeCommitted += new EventHandler(RibbonItem_ChangeCommitted);
            rbtnFontSizeUp = Btn("rbtnFontSizeUp", "A+", ActionTypeEnum.FontSizeUp, "Grow font");
            rbtnFontSizeDown = Btn("rbtnFontSizeDown", "A-", ActionTypeEnum.FontSizeDown, "Shrink font");
            rbtnFontBold = Tgl("rbtnFontBold", "B", ActionTypeEnum.FontBold, "Bold");
            rbtnFontItalic = Tgl("rbtnFontItalic", "I", ActionTypeEnum.FontItalic, "Italic");
            rbtnFontUnderline = Tgl("rbtnFontUnderline", "U", ActionTypeEnum.FontUnderline, "Underline");
            rbtnTextColor = new RibbonColorPicker();
            Tagged(rbtnTextColor, "rbtnTextColor", ActionTypeEnum.TextColor, "Text color");
            rbtnTextColor.Text = "Text";
            rbtnFillColor = new RibbonColorPicker();
            Tagged(rbtnFillColor, "rbtnFillColor", ActionTypeEnum.FillColor, "Fill color of the fields, or of the section when no field is selected");
            rbtnFillColor.Text = "Fill";
            // Starts white so the fill picker shows a color before any field is selected.
            rbtnFillColor.Color = Color.White;
            rbtnTextAlignLeft = Tgl("rbtnTextAlignLeft", "Left", ActionTypeEnum.TextAlignLeft, "Align text left");
            rbtnTextAlignCenter = Tgl("rbtnTextAlignCenter", "Center", ActionTypeEnum.TextAlignCenter, "Center text");
            rbtnTextAlignRight = Tgl("rbtnTextAlignRight", "Right", ActionTypeEnum.TextAlignRight, "Align text right");
            rbtnTextAlignJustify = Tgl("rbtnTextAlignJustify", "Justify", ActionTypeEnum.TextAlignJustify, "Justify text");
            // Home tab: clipboard and report buttons, then the font and alignment items built
            // above.
            rtHome = NewTab("rtHome", "Home",
                Grp("rgClipboard", "Clipboard",
                    Btn("rbtnPasteFields", "Paste", ActionTypeEnum.PasteFields, "Paste fields"),
                    Btn("rbtnCutFields", "Cut", ActionTypeEnum.CutFields, "Cut the selected fields"),
                    Btn("rbtnCopyFields", "Copy", ActionTypeEnum.CopyFields, "Copy the selected fields"),
                    Btn("rbtnDeleteFields", "Delete", ActionTypeEnum.DeleteFields, "Delete the selected fields"),
                    Btn("rbtnUndo", "Undo", ActionTypeEnum.Undo, "Undo", Keys.Control | Keys.Z),
                    Btn("rbtnRedo", "Redo", ActionTypeEnum.Redo, "Redo", Keys.Control | Keys.Y)),
                Grp("rgReports", "Reports",
                    Btn("rbtnNewReport", "New Report", ActionTypeEnum.NewReport, "Add a report to the template"),
                    Btn("rbtnCutReport", "Cut Report", ActionTypeEnum.CutReport, "Cut the selected report"),
                    Btn("rbtnCopyReport", "Copy Report", ActionTypeEnum.CopyReport, "Copy the selected report"),
                    Btn("rbtnPasteReport", "Paste Report", ActionTypeEnum.PasteReport, "Paste a report"),
                    Btn("rbtnDeleteReport", "Delete Report", ActionTypeEnum.DeleteReport, "Delete the selected report")),
                Grp("rgFont", "Font", rcbFontName, rcbFontSize, rbtnFontSizeUp, rbtnFontSizeDown,
                    rbtnFontBold, rbtnFontItalic, rbtnFontUnderline, rbtnTextColor, rbtnFillColor),
                Grp("rgTextAlign", "Alignment", rbtnTextAlignLeft, rbtnTextAlignCenter, rbtnTextAlignRight, rbtnTextAlignJustify));

            // Design: the field tools, then the tools group that holds the zoom in design mode
            rbtnFieldArrow = Tgl("rbtnFieldArrow", "Select", ActionTypeEnum.FieldArrow, "Select fields");
            rbtnFieldLabel = Tgl("rbtnFieldLabel", "Label", ActionTypeEnum.FieldLabel, "Add a label");
            // Mnu entries get the menu's tag too, so a pick from the list dispatches the same
            // command as the menu.
            rbtnFieldDataField = Mnu("rbtnFieldDataField", "Data Field", ActionTypeEnum.FieldDataField, "Add a data field");
            rbtnFieldCalculated = Tgl("rbtnFieldCalculated", "Calculated", ActionTypeEnum.FieldCalculated, "Add a calculated field");
            rbtnFieldCommonCalculated = Mnu("rbtnFieldCommonCalculated", "Common", ActionTypeEnum.FieldCommonCalculated, "Add a common field");
            rbtnFieldUnboundPicture = Tgl("rbtnFieldUnboundPicture", "Picture", ActionTypeEnum.FieldUnboundPicture, "Add a picture from a file");
            rbtnFieldBoundPicture = Mnu("rbtnFieldBoundPicture", "Bound Picture", ActionTypeEnum.FieldBoundPicture, "Add a picture bound to the item's image");
            rbtnFieldCheckBox = Mnu("rbtnFieldCheckBox", "Check Box", ActionTypeEnum.FieldCheckBox, "Add a check box field");
            rbtnFieldRtf = Mnu("rbtnFieldRtf", "Rich Text", ActionTypeEnum.FieldRtf, "Add a rich text field");
            rbtnFieldSubReport = Mnu("rbtnFieldSubReport", "Subreport", ActionTypeEnum.FieldSubReport, "Add a subreport");
            rbtnFieldBarCode = Mnu("rbtnFieldBarCode", "Bar Code", ActionTypeEnum.FieldBarCode, "Add a bar code of a data field");
            rbtnFieldBarCode1 = Tgl("rbtnFieldBarCode1", "Bar Code...", ActionTypeEnum.FieldBarCode1, "Add a bar code of an expression");
            rbtnFieldLine = Tgl("rbtnFieldLine", "Line", ActionTypeEnum.FieldLine, "Add a line");
            rbtnFieldRectangle = Tgl("rbtnFieldRectangle", "Rectangle", ActionTypeEnum.FieldRectangle, "Add a rectangle");
            rbtnFieldPageBreak = Tgl("rbtnFieldPageBreak", "Page Break", ActionTypeEnum.FieldPageBreak, "Add a page break");
            rbtnFieldGradient = Tgl("rbtnFieldGradient", "Gradient", ActionTypeEnum.FieldGradient, "Add a gradient");
            rbtnItemNumber = Tgl("rbtnItemNumber", "Item Number", ActionTypeEnum.ItemNumber, "Add an item number");
            rbtnRecordPerPage = Tgl("rbtnRecordPerPage", "Record Counter", ActionTypeEnum.RecordPerPage, "Add a record counter (Detail section)");
            rgFields = Grp("rgFields", "Fields", rbtnFieldArrow, rbtnFieldLabel, rbtnFieldDataField, rbtnFieldCalculated,
                rbtnFieldCommonCalculated, rbtnFieldUnboundPicture, rbtnFieldBoundPicture, rbtnFieldCheckBox, rbtnFieldRtf,
                rbtnFieldSubReport, rbtnFieldBarCode, rbtnFieldBarCode1, rbtnFieldLine, rbtnFieldRectangle, rbtnFieldPageBreak,
                rbtnFieldGradient, rbtnItemNumber, rbtnRecordPerPage);
            // The zoom menu sits in the Design tab's Tools group; its fixed entries are the
            // s_zoomLevels percentages.
            rbtnZoom = Mnu("rbtnZoom", "Zoom", ActionTypeEnum.Zoom, "Zoom", s_zoomLevels);
            rgTools = Grp("rgTools", "Tools",
                Tgl("rbtnPropertyGrid", "Properties", ActionTypeEnum.ShowPropertyGrid, "Show the property grid"),
                Btn("rbtnPreview", "Preview", ActionTypeEnum.Preview, "Preview the report", Keys.F5),
                rbtnZoom);
            rtDesign = NewTab("rtDesign", "Design", rgFields, rgTools);

            // Arrange
            rtArrange = NewTab("rtArrange", "Arrange",
                Grp("rgAlign", "Align",
                    Btn("rbtnAlignLeft", "Left", ActionTypeEnum.AlignLeft, "Align left edges"),
                    Btn("rbtnAlignRight", "Right", ActionTypeEnum.AlignRight, "Align right edges"),
                    Btn("rbtnAlignTop", "Top", ActionTypeEnum.AlignTop, "Align top edges"),
                    Btn("rbtnAlignBottom", "Bottom", ActionTypeEnum.AlignBottom, "Align bottom edges")),
                Grp("rgSize", "Size",
                    Btn("rbtnSameWidth", "Same Width", ActionTypeEnum.SameWidth, "Make the fields as wide as the first"),
                    Btn("rbtnSameHeight", "Same Height", ActionTypeEnum.SameHeight, "Make the fields as high as the first"),
                    Btn("rbtnSameSize", "Same Size", ActionTypeEnum.SameSize, "Make the fields as large as the first")),
                Grp("rgPosition", "Position",
                    Btn("rbtnBringToFront", "Bring to Front", ActionTypeEnum.BringToFront, "Draw the fields over the others"),
                    Btn("rbtnSendToBack", "Send to Back", ActionTypeEnum.SendToBack, "Draw the fields under the others")),
                Grp("rgGrid", "Grid",
                    Tgl("rbtnShowGrid", "Show Grid", ActionTypeEnum.ShowGrid, "Show the grid"),
                    Tgl("rbtnSnapToGrid", "Snap to Grid", ActionTypeEnum.SnapToGrid, "Snap fields to the grid")));

            // Page Setup
            rtPageSetup = NewTab("rtPageSetup", "Page Setup",
                Grp("rgOrientation", "Orientation",
                    Tgl("rbtnPortrait", "Portrait", ActionTypeEnum.Portrait, "Portrait pages"),
                    Tgl("rbtnLandscape", "Landscape", ActionTypeEnum.Landscape, "Landscape pages")),
                Grp("rgPaper", "Paper", Mnu("rbtnPaperSize", "Paper Size", ActionTypeEnum.PaperSize, "Paper size", s_paperSizes)),
                Grp("rgColumns", "Columns", Tgl("rbtnColumns", "Two Columns", ActionTypeEnum.Columns, "Print the detail in two columns")));

            // Preview
            rebPageNo = new RibbonEditBox();
            // Shows the current page as a one-based number, set by UpdateUINavigation.
            Tagged(rebPageNo, "rebPageNo", ActionTypeEnum.PageNo, "Go to page");
            rebPageNo.TextAreaWidth = 40;
            rebPageNo.ChangeCommitted += new EventHandler(RibbonItem_ChangeCommitted);
            rbtnPreviousView = Split("rbtnPreviousView", "Back", ActionTypeEnum.PreviousView, "Previous view");
            // Each drop-down first fills its history entries and then wires them, as they are new
            // items.
            rbtnPreviousView.DropDown += delegate { DoPreviousViewDropDown(); WireRibbonItems(); };
            rbtnNextView = Split("rbtnNextView", "Forward", ActionTypeEnum.NextView, "Next view");
            rbtnNextView.DropDown += delegate { DoNextViewDropDown(); WireRibbonItems(); };
            rbtnHandTool = Tgl("rbtnHandTool", "Hand", ActionTypeEnum.HandTool, "Hand tool");
            rbtnTextSelectTool = Tgl("rbtnTextSelectTool", "Select Text", ActionTypeEnum.TextSelectTool, "Text select tool");
            rbtnPreviewFind = Tgl("rbtnPreviewFind", "Find", ActionTypeEnum.PreviewFind, "Find text");
            RibbonMenu exportMenu = Mnu("rbtnPreviewExport", "Export To", ActionTypeEnum.PreviewExport, "Export the report");
            // Each entry is "name,filter index"; the index counts into _exportFilter from one: 1
            // Paged HTML, 3 Plain HTML, 4 PDF, 5 Text, 10 TIFF, 11 Paged Text.
            string[] exports = { "Paged HTML,1", "HTML,3", "PDF,4", "Text,5", "TIFF,10", "Paged Text,11" };
            foreach (string s in exports)
            {
                // Tag: the action, the format and the export filter index
                RibbonButton b = new RibbonButton(s.Split(',')[0]);
                // "Paged HTML,1" gives the Tag "PreviewExport,Paged HTML,1"; TryGetActionType
                // keeps only PreviewExport, and the rest stays in the Tag for DoPreviewExport.
                b.Tag = "PreviewExport," + s;
                exportMenu.Items.Add(b);
            }
            // Created empty for the Preview tab.
            rgZoom = Grp("rgZoom", "Zoom");
            rtPreview = NewTab("rtPreview", "Preview",
                Grp("rgPreviewPrint", "Print",
                    Btn("rbtnPreviewPrint", "Print", ActionTypeEnum.PreviewPrint, "Print the report", Keys.Control | Keys.P),
                    Btn("rbtnClosePreview", "Close Preview", ActionTypeEnum.ClosePreview, "Back to the designer")),
                rgZoom,
                Grp("rgNavigation", "Navigation",
                    Btn("rbtnFirstPage", "First", ActionTypeEnum.FirstPage, "First page"),
                    Btn("rbtnPreviousPage", "Previous", ActionTypeEnum.PreviousPage, "Previous page"),
                    rebPageNo,
                    Btn("rbtnNextPage", "Next", ActionTypeEnum.NextPage, "Next page"),
                    Btn("rbtnLastPage", "Last", ActionTypeEnum.LastPage, "Last page"),
                    rbtnPreviousView, rbtnNextView),
                Grp("rgPreviewTools", "Tools", rbtnHandTool, rbtnTextSelectTool, rbtnPreviewFind),
                Grp("rgExport", "Export",
                    Btn("rbtnExportReport", "Export...", ActionTypeEnum.ExportReport, "Export the report to a file"),
                    exportMenu));
            // Hidden at start, as the form opens in design mode.
            rtPreview.Visible = false;

            // Tabs appear in this order.
            rbnMain.Tabs.AddRange(new RibbonTab[] { rtHome, rtDesign, rtArrange, rtPageSetup, rtPreview });
            rbnMain.EndInit();
        }

        /// <summary>
        /// The status bar: the status text at the left; render error, page, report, SIF and zoom at
        /// the right (ShowStatus shows the page and error items in preview only).
        /// </summary>
        void InitializeStatusBar()
        {
            sbMain = new C1StatusBar();
            sbMain.Name = "sbMain";
            sbMain.BeginInit();
            // No command tag, so no Action writes to this label.
            rlblStatusBarText = Lbl("rlblStatusBarText", null);
            rlblStatusBarText.Text = "Ready";
            sbMain.LeftPaneItems.Add(rlblStatusBarText);
            // Starts with no tooltip; ReportError puts a message in it.
            rbtnRenderError = Btn("rbtnRenderError", "Render Error", ActionTypeEnum.ErrorToClipboard, null);
            rsepRenderError = Sep("rsepRenderError");
            rlblPageInfo = Lbl("rlblPageInfo", ActionTypeEnum.PageInfo);
            rlblSelectedReport = Lbl("rlblSelectedReport", ActionTypeEnum.SelectedReport);
            rlblSifName = Lbl("rlblSifName", ActionTypeEnum.SifName);
            rlblZoom = Lbl("rlblZoom", ActionTypeEnum.ZoomLabel);
            rtbZoom = new RibbonTrackBar();
            Tagged(rtbZoom, "rtbZoom", ActionTypeEnum.ZoomSlider, "Zoom");
            rtbZoom.Minimum = 0;
            rtbZoom.Maximum = 100;
            rtbZoom.Width = 120;
            // UIUpdating is on while UpdateUIZoom moves the slider, so that move does not set the
            // zoom again.
            rtbZoom.ChangeCommitted += delegate { if (!UIUpdating) SetZoom(SliderToZoom(rtbZoom.Value)); };
            sbMain.RightPaneItems.AddRange(new RibbonItem[]
            {
                rbtnRenderError, rsepRenderError, rlblPageInfo, Sep("ribbonSeparator12"),
                rlblSelectedReport, Sep("ribbonSeparator17"), rlblSifName, Sep("ribbonSeparator24"), rlblZoom, rtbZoom
            });
            sbMain.EndInit();
        }

        #endregion

        #region ** item builders

        /// <summary>
        /// Sets the name, tooltip and the command's member name as Tag, then returns the same item
        /// typed as it was passed, so the builders can keep setting members.
        /// </summary>
        static T Tagged<T>(T item, string name, ActionTypeEnum type, string toolTip) where T : RibbonItem
        {
            item.Name = name;
            item.Tag = type.ToString();
            item.ToolTip = toolTip;
            return item;
        }

        /// <summary>
        /// Keys.None means no shortcut.
        /// </summary>
        static RibbonButton Btn(string name, string text, ActionTypeEnum type, string toolTip, Keys keys = Keys.None)
        {
            RibbonButton b = Tagged(new RibbonButton(text), name, type, toolTip);
            b.ShortcutKeys = keys;
            return b;
        }

        static RibbonToggleButton Tgl(string name, string text, ActionTypeEnum type, string toolTip)
        {
            RibbonToggleButton b = Tagged(new RibbonToggleButton(), name, type, toolTip);
            b.Text = text;
            return b;
        }

        /// <summary>
        /// A drop-down menu; its fixed entries (if any) carry the menu's command.
        /// </summary>
        static RibbonMenu Mnu(string name, string text, ActionTypeEnum type, string toolTip, params string[] items)
        {
            // Each fixed entry carries the menu's command: the zoom entries carry Zoom and the
            // paper entries PaperSize.
            RibbonMenu m = Tagged(new RibbonMenu(), name, type, toolTip);
            m.Text = text;
            foreach (string s in items)
            {
                RibbonButton b = new RibbonButton(s);
                b.Tag = type.ToString();
                m.Items.Add(b);
            }
            return m;
        }

        static RibbonSplitButton Split(string name, string text, ActionTypeEnum type, string toolTip)
        {
            RibbonSplitButton b = Tagged(new RibbonSplitButton(), name, type, toolTip);
            b.Text = text;
            return b;
        }

        /// <summary>
        /// A label given no command keeps a null Tag and so belongs to no Action.
        /// </summary>
        static RibbonLabel Lbl(string name, ActionTypeEnum? type)
        {
            RibbonLabel l = new RibbonLabel();
            l.Name = name;
            if (type != null)
                l.Tag = type.ToString();
            return l;
        }

        static RibbonSeparator Sep(string name)
        {
            RibbonSeparator s = new RibbonSeparator();
            s.Name = name;
            return s;
        }

        static RibbonGroup Grp(string name, string text, params RibbonItem[] items)
        {
            RibbonGroup g = new RibbonGroup();
            g.Name = name;
            g.Text = text;
            g.Items.AddRange(items);
            return g;
        }

        static RibbonTab NewTab(string name, string text, params RibbonGroup[] groups)
        {
            RibbonTab t = new RibbonTab();
            t.Name = name;
            t.Text = text;
            t.Groups.AddRange(groups);
            return t;
        }

        /// <summary>
        /// Every ribbon item: tabs, groups and their items (with menu entries), the application
        /// menu and the status bar.
        /// </summary>
        IEnumerable<RibbonItem> AllRibbonItems()
        {
            // Collects the items of every tab's groups, both panes of the application menu and
            // both panes of the status bar.
            List<RibbonItem> all = new List<RibbonItem>();
            foreach (RibbonTab tab in rbnMain.Tabs)
                foreach (RibbonGroup g in tab.Groups)
                    AddItems(all, g.Items);
            AddItems(all, ramMain.Items);
            AddItems(all, ramMain.RightPaneItems);
            AddItems(all, sbMain.LeftPaneItems);
            AddItems(all, sbMain.RightPaneItems);
            return all;
        }

        /// <summary>
        /// Descends into RibbonMenu and RibbonSplitButton entries only, so combo box entries are
        /// not collected.
        /// </summary>
        static void AddItems(List<RibbonItem> all, RibbonItemCollection items)
        {
            foreach (RibbonItem it in items)
            {
                all.Add(it);
                if (it is RibbonMenu)
                    AddItems(all, ((RibbonMenu)it).Items);
                else if (it is RibbonSplitButton)
                    AddItems(all, ((RibbonSplitButton)it).Items);
            }
        }

        /// <summary>
        /// Sends the clicks of every ribbon item to the dispatcher, including items added later
        /// (drop-down entries, custom field buttons, history entries).
        /// </summary>
        void WireRibbonItems()
        {
            foreach (RibbonItem it in AllRibbonItems())
            {
                // Add returns true only the first time an item is seen, so each item gets one
                // Click handler.
                if (_wiredItems.Add(it))
                    it.Click += new EventHandler(RibbonItem_Click);
            }
        }

        #endregion

        #region ** dispatcher

        /// <summary>
        /// Runs the command of a clicked ribbon item: the Do… method its Tag (or its menu's Tag)
        /// names. Custom field buttons carry a Field and history entries a ViewHistoryItem.
        /// </summary>
        private void RibbonItem_Click(object sender, EventArgs e)
        {
            RibbonItem item = sender as RibbonItem;
            // a pick from a combo box's list is handled by the box's ChangeCommitted
            if (item == null || UIUpdating || item.Parent is RibbonComboBox)
                return;
            // A failing command is shown by ReportError, and the UI is still updated afterwards.
            try
            {
                ActionTypeEnum type;
                // Field and ViewHistoryItem tags are tested before the command name, since those
                // items carry no name.
                if (item.Tag is Field)
                    DoCreateField(item);
                else if (item.Tag is ViewHistoryItem)
                    GoToHistoryItem((ViewHistoryItem)item.Tag);
                else if (TryGetActionType(item, out type))
                    RunAction(type, item);
            }
            catch (Exception ex)
            {
                ReportError(ex);
            }
            // No update once the form is disposing or an exit command set endTheProgram.
            if (!IsDisposed && !Disposing && !endTheProgram)
                UpdateUI();
        }

        /// <summary>
        /// A committed font name, font size or page number.
        /// </summary>
        private void RibbonItem_ChangeCommitted(object sender, EventArgs e)
        {
            // UIUpdating is on while UpdateUI writes values back into these boxes, so those writes
            // do not count as commits.
            if (UIUpdating)
                return;
            try
            {
                RibbonChangeCommitted((RibbonItem)sender);
            }
            catch (Exception ex)
            {
                ReportError(ex);
            }
            // Runs even after a failure, so the boxes show the values actually applied.
            UpdateUI();
        }

        /// <summary>
        /// Shows a command's failure; in preview it also stays on the status bar's error button
        /// (a click copies it).
        /// </summary>
        void ReportError(Exception ex)
        {
            // _reportDesignMode false means preview: the message stays in the button's tooltip
            // until UpdateCommands clears it in design mode.
            if (!_reportDesignMode)
            {
                rbtnRenderError.ToolTip = ex.Message;
                ShowStatus();
            }
            AppUtils.Warn(ex.Message, "ProjectSpec Print");
        }

        /// <summary>
        /// Reads the item's string Tag, or its parent's when the item has none, and parses the part
        /// before the first comma as a member name, case-sensitive. "PreviewExport,PDF,4" gives
        /// PreviewExport; a missing or unknown tag returns false and the click does nothing.
        /// </summary>
        static bool TryGetActionType(RibbonItem item, out ActionTypeEnum type)
        {
            string tag = item.Tag as string;
            if (tag == null && item.Parent != null)
                tag = item.Parent.Tag as string;
            // The out value must be set even when parsing fails; callers ignore it then.
            type = ActionTypeEnum.New;
            return tag != null && Enum.TryParse(tag.Split(',')[0], false, out type);
        }

        /// <summary>
        /// Maps each command to its handler; commands without a case here, such as FontName,
        /// FontSize, PageNo and the status labels, do nothing on a click.
        /// </summary>
        void RunAction(ActionTypeEnum type, RibbonItem item)
        {
            switch (type)
            {
                case ActionTypeEnum.New: DoNew(); break;
                case ActionTypeEnum.Open: DoOpen(); break;
                case ActionTypeEnum.Save: DoSave(); break;
                case ActionTypeEnum.SaveAs: DoSaveAs(); break;
                case ActionTypeEnum.Close: DoClose(); break;
                case ActionTypeEnum.ReportInfo: DoReportInfo(); break;
                case ActionTypeEnum.Options: DoOptions(); break;
                case ActionTypeEnum.HelpContents: DoHelpContents(); break;
                case ActionTypeEnum.About: DoAbout(); break;
                case ActionTypeEnum.Exit: DoExit(); break;
                case ActionTypeEnum.SaveAndExit: DoSaveAndExit(); break;
                case ActionTypeEnum.CancelAndExit: DoCancelAndExit(); break;
                case ActionTypeEnum.CutFields: DoCutFields(); break;
                case ActionTypeEnum.CopyFields: DoCopyFields(); break;
                case ActionTypeEnum.PasteFields: DoPasteFields(); break;
                case ActionTypeEnum.DeleteFields: DoDeleteFields(); break;
                case ActionTypeEnum.Undo: DoUndo(); break;
                case ActionTypeEnum.Redo: DoRedo(); break;
                case ActionTypeEnum.NewReport: DoNewReport(); break;
                case ActionTypeEnum.CutReport: DoCutReport(); break;
                case ActionTypeEnum.CopyReport: DoCopyReport(); break;
                case ActionTypeEnum.PasteReport: DoPasteReport(); break;
                case ActionTypeEnum.DeleteReport: DoDeleteReport(); break;
                // The font buttons share one handler that reads the clicked item.
                case ActionTypeEnum.FontSizeUp:
                case ActionTypeEnum.FontSizeDown:
                case ActionTypeEnum.FontBold:
                case ActionTypeEnum.FontItalic:
                case ActionTypeEnum.FontUnderline:
                case ActionTypeEnum.TextColor:
                    DoFontStyle(item);
                    break;
                case ActionTypeEnum.FillColor: DoSetBackColor(); break;
                case ActionTypeEnum.TextAlignLeft:
                case ActionTypeEnum.TextAlignCenter:
                case ActionTypeEnum.TextAlignRight:
                case ActionTypeEnum.TextAlignJustify:
                    DoTextAlign(item);
                    break;
                // FieldArrow shares the field tool handler with the tools that arm a field.
                case ActionTypeEnum.FieldArrow:
                case ActionTypeEnum.FieldLabel:
                case ActionTypeEnum.FieldDataField:
                case ActionTypeEnum.FieldCalculated:
                case ActionTypeEnum.FieldCommonCalculated:
                case ActionTypeEnum.FieldUnboundPicture:
                case ActionTypeEnum.FieldBoundPicture:
                case ActionTypeEnum.FieldCheckBox:
                case ActionTypeEnum.FieldRtf:
                case ActionTypeEnum.FieldSubReport:
                case ActionTypeEnum.FieldBarCode:
                case ActionTypeEnum.FieldBarCode1:
                case ActionTypeEnum.FieldLine:
                case ActionTypeEnum.FieldRectangle:
                case ActionTypeEnum.FieldPageBreak:
                case ActionTypeEnum.FieldGradient:
                case ActionTypeEnum.ItemNumber:
                case ActionTypeEnum.RecordPerPage:
                    DoCreateField(item);
                    break;
                case ActionTypeEnum.ShowPropertyGrid: DoShowPropertyGrid(); break;
                case ActionTypeEnum.Preview: DoPreview(); break;
                case ActionTypeEnum.Zoom:
                    // A click on the menu item itself falls through; only its entries change the
                    // zoom.
                    if (item.Parent == rbtnZoom)
                        SetZoom(float.Parse(item.Text.TrimEnd('%'), CultureInfo.InvariantCulture) / 100f);
                    break;
                case ActionTypeEnum.AlignLeft: DoAlign(AlignOperationEnum.Left); break;
                case ActionTypeEnum.AlignRight: DoAlign(AlignOperationEnum.Right); break;
                case ActionTypeEnum.AlignTop: DoAlign(AlignOperationEnum.Top); break;
                case ActionTypeEnum.AlignBottom: DoAlign(AlignOperationEnum.Bottom); break;
                case ActionTypeEnum.SameWidth: DoSameSize(true, false); break;
                case ActionTypeEnum.SameHeight: DoSameSize(false, true); break;
                case ActionTypeEnum.SameSize: DoSameSize(true, true); break;
                case ActionTypeEnum.BringToFront: DoFieldOrder(true); break;
                case ActionTypeEnum.SendToBack: DoFieldOrder(false); break;
                // These toggles flip the designer's grid directly; UpdateUIGrid then shows the new
                // state.
                case ActionTypeEnum.ShowGrid: _designer.Grid.Visible = !_designer.Grid.Visible; break;
                case ActionTypeEnum.SnapToGrid: _designer.Grid.Snap = !_designer.Grid.Snap; break;
                case ActionTypeEnum.Portrait: DoOrientation(OrientationEnum.Portrait); break;
                case ActionTypeEnum.Landscape: DoOrientation(OrientationEnum.Landscape); break;
                case ActionTypeEnum.PaperSize:
                    // Only an entry of the paper menu carries a size: "A4" parses to PaperKind.A4.
                    if (item.Parent is RibbonMenu)
                        DoPaperSize((PaperKind)Enum.Parse(typeof(PaperKind), item.Text));
                    break;
                case ActionTypeEnum.Columns:
                    // The flag flips even without a report; with one, the old state is saved for
                    // undo, DoColumns applies the change and the template is marked dirty.
                    do2Columns = !do2Columns;
                    if (_designer.Report != null)
                    {
                        _designer.UndoStack.SaveState();
                        DoColumns();
                        SetDirty();
                    }
                    break;
                case ActionTypeEnum.PreviewPrint: DoPreviewPrint(); break;
                case ActionTypeEnum.ClosePreview: DoClosePrintPreview(); break;
                // Page indexes are zero-based, so LastPage goes to PageCount - 1.
                case ActionTypeEnum.FirstPage: _preview.StartPageIdx = 0; break;
                case ActionTypeEnum.PreviousPage: _preview.StartPageIdx = _preview.StartPageIdx - 1; break;
                case ActionTypeEnum.NextPage: _preview.StartPageIdx = _preview.StartPageIdx + 1; break;
                case ActionTypeEnum.LastPage: _preview.StartPageIdx = _preview.PageCount - 1; break;
                case ActionTypeEnum.PreviousView: _preview.HistoryPrevious(); break;
                case ActionTypeEnum.NextView: _preview.HistoryNext(); break;
                case ActionTypeEnum.HandTool:
                case ActionTypeEnum.TextSelectTool:
                case ActionTypeEnum.PreviewFind:
                    DoPreviewTool(item);
                    break;
                case ActionTypeEnum.PreviewExport: DoPreviewExport(item); break;
                case ActionTypeEnum.ExportReport: ExportReport(); break;
                case ActionTypeEnum.ErrorToClipboard: DoErrorToClipboard(); break;
            }
        }

        /// <summary>
        /// Finds the entry by reference and moves the preview to its index; an entry no longer in
        /// the history is ignored.
        /// </summary>
        void GoToHistoryItem(ViewHistoryItem h)
        {
            for (int i = 0; i < _preview.ViewHistory.Count; i++)
            {
                if (_preview.ViewHistory[i] == h)
                {
                    _preview.GoToHistoryEntry(i);
                    return;
                }
            }
        }

        #endregion

        #region ** commands of the Arrange, Page Setup and zoom items

        /// <summary>
        /// Saves undo state before the change, so Undo puts the fields back where they were.
        /// </summary>
        void DoAlign(AlignOperationEnum op)
        {
            _designer.UndoStack.SaveState();
            _designer.AlignSelectedFields(op);
            SetDirty();
        }

        /// <summary>
        /// Gives the selected fields the width and/or height of the first one selected.
        /// </summary>
        void DoSameSize(bool width, bool height)
        {
            Field[] fl = _designer.SelectedFields;
            // Fewer than two fields leave nothing to match.
            if (fl.Length < 2)
                return;
            _designer.UndoStack.SaveState();
            // fl[0] is set from itself and keeps its size: widths 1000, 1500 and 800 become 1000,
            // 1000 and 1000.
            foreach (Field f in fl)
            {
                if (width)
                    f.Width = fl[0].Width;
                if (height)
                    f.Height = fl[0].Height;
            }
            SetDirty();
        }

        /// <summary>
        /// Fields are drawn in collection order: bringing to front moves the selected fields to
        /// the end, sending to back moves all others behind them.
        /// </summary>
        void DoFieldOrder(bool toFront)
        {
            Field[] sel = _designer.SelectedFields;
            // With no selection, no undo state is saved and the order stays.
            if (sel.Length == 0)
                return;
            _designer.UndoStack.SaveState();
            FieldCollection fields = _designer.Report.Fields;
            List<Field> moved = new List<Field>();
            foreach (Field f in fields)
            {
                // >= binds tighter than ==, so a field moves when its being selected equals
                // toFront: selected fields when bringing forward, unselected ones when sending
                // back.
                if (Array.IndexOf(sel, f) >= 0 == toFront)
                    moved.Add(f);
            }
            // Removing and adding again puts each moved field at the end, keeping their order:
            // with A, B, C, D and B selected, front gives A, C, D, B and back gives B, A, C, D.
            foreach (Field f in moved)
            {
                fields.Remove(f);
                fields.Add(f);
            }
            // Selects the same fields again after the reordering.
            _designer.SelectedFields = sel;
            SetDirty();
        }

        void DoOrientation(OrientationEnum orientation)
        {
            // Without a report nothing changes and no undo state is saved.
            if (_designer.Report == null)
                return;
            _designer.UndoStack.SaveState();
            _designer.Report.Layout.Orientation = orientation;
            SetDirty();
        }

        void DoPaperSize(PaperKind paper)
        {
            if (_designer.Report == null)
                return;
            _designer.UndoStack.SaveState();
            _designer.Report.Layout.PaperSize = paper;
            SetDirty();
        }

        /// <summary>
        /// The zoom of the visible view (designer or preview), 1 being 100%.
        /// </summary>
        float CurrentZoom
        {
            get { return _reportDesignMode ? _designer.Zoom : _preview.Zoom; }
        }

        /// <summary>
        /// Clamps the factor to between cMinZoom and 5, that is 500%, so 6 becomes 5; applies it to
        /// the visible view and shows the new zoom at once.
        /// </summary>
        void SetZoom(float zoom)
        {
            zoom = Math.Max(cMinZoom, Math.Min(5f, zoom));
            if (_reportDesignMode)
                _designer.Zoom = zoom;
            else
                _preview.Zoom = zoom;
            UpdateUIZoom(true);
        }

        /// <summary>
        /// Falls back to the current zoom while _zoomSliderScale is null, so the slider then leaves
        /// the zoom as it is.
        /// </summary>
        float SliderToZoom(int value)
        {
            return _zoomSliderScale != null ? _zoomSliderScale.ZoomValue(value) : CurrentZoom;
        }

        /// <summary>
        /// Lists the rendered pages on the Pages and Outline pages.
        /// </summary>
        void FillPreviewPages()
        {
            // Both lists are rebuilt from scratch; BeginUpdate holds their redraw until the end.
            lstPages.BeginUpdate();
            lstPages.Items.Clear();
            tvOutline.BeginUpdate();
            tvOutline.Nodes.Clear();
            // Only a C1Report document is listed; with any other document both lists stay empty.
            C1Report doc = _preview.Document as C1Report;
            if (doc != null)
            {
                // The root shows the report name, or "Report" when it has none, and is tagged 0,
                // the first page.
                TreeNode root = tvOutline.Nodes.Add(string.IsNullOrEmpty(doc.ReportName) ? "Report" : doc.ReportName);
                root.Tag = 0;
                for (int i = 0; i < _preview.PageCount; i++)
                {
                    // Page text is one-based: index 0 shows "Page 1".
                    string page = string.Format("Page {0}", i + 1);
                    lstPages.Items.Add(page);
                    root.Nodes.Add(page).Tag = i;
                }
                root.Expand();
            }
            tvOutline.EndUpdate();
            lstPages.EndUpdate();
        }

        #endregion

        #region ** UI update

        /// <summary>
        /// Takes the program's state from the designer, the preview and the renderer.
        /// </summary>
        void UpdateState()
        {
            _state.DesignMode = _reportDesignMode;
            _state.Report = _designer.Report;
            // No report or no selection gives an empty array, never null.
            _state.Fields = (_designer.Report != null ? _designer.SelectedFields : null) ?? new Field[0];
            // Rendering counts whether the form marked it or the renderer reports it.
            _state.PreviewRendering = _isPreviewRendering || _reportRender.IsBusy;
            _state.PageCount = _preview.Document != null ? _preview.PageCount : 0;
            // -1 without pages, so nothing treats a page as current.
            _state.PageIndex = _state.PageCount > 0 ? _preview.StartPageIdx : -1;
        }

        /// <summary>
        /// Sets a command's enabled state and returns its Action so the caller can also set Text,
        /// Pressed, Color or Value.
        /// </summary>
        Action Act(ActionTypeEnum type, bool enabled)
        {
            Action a = _actions[type];
            a.Enabled = enabled;
            return a;
        }

        /// <summary>
        /// Shows the actions on the ribbon now when asked, or when no full UI update is under way
        /// (a full update shows everything once, at its end).
        /// </summary>
        void ShowActions(bool now)
        {
            // While UIUpdating, a request without now is skipped, and the full update shows all
            // items once at its end.
            if (now || !UIUpdating)
            {
                UpdateRibbonItems(AllRibbonItems());
                // Places the status bar items again after their texts changed.
                sbMain.Relayout();
            }
        }

        bool Designing
        {
            // True only in design mode with no render running; most design commands require it.
            get { return _state.DesignMode && !_state.PreviewRendering; }
        }

        void UpdateUIApplicationMenu(bool show)
        {
            bool hasReports = _reportList.Items.Count > 0;
            Act(ActionTypeEnum.New, Designing);
            // _noFile disables Open, Save As and Close.
            Act(ActionTypeEnum.Open, Designing && !_noFile);
            // Save needs only reports and no render, so it also works in preview.
            Act(ActionTypeEnum.Save, hasReports && !_state.PreviewRendering);
            Act(ActionTypeEnum.SaveAs, hasReports && !_state.PreviewRendering && !_noFile);
            Act(ActionTypeEnum.Close, Designing && hasReports && !_noFile);
            Act(ActionTypeEnum.ReportInfo, Designing && _reportList.SelectedItem != null);
            Act(ActionTypeEnum.Options, !_state.PreviewRendering);
            Act(ActionTypeEnum.HelpContents, true);
            Act(ActionTypeEnum.About, true);
            ShowActions(show);
        }

        void UpdateUIEdit(bool show)
        {
            bool fields = Designing && _state.Fields.Length > 0;
            bool report = Designing && _state.Report != null;
            bool selReport = Designing && _reportList.SelectedItem != null;
            Act(ActionTypeEnum.CutFields, fields);
            Act(ActionTypeEnum.CopyFields, fields);
            Act(ActionTypeEnum.DeleteFields, fields);
            // Paste needs a report and something the designer can paste.
            Act(ActionTypeEnum.PasteFields, report && _designer.ClipboardHandler.CanPaste);
            Act(ActionTypeEnum.Undo, report && _designer.UndoStack.CanUndo);
            Act(ActionTypeEnum.Redo, report && _designer.UndoStack.CanRedo);
            // New Report needs a SIF data source.
            Act(ActionTypeEnum.NewReport, Designing && AppDataSource.sifDataSource != null);
            Act(ActionTypeEnum.CutReport, selReport);
            Act(ActionTypeEnum.CopyReport, selReport);
            Act(ActionTypeEnum.DeleteReport, selReport);
            // Paste Report is on whenever designing, even with no report selected.
            Act(ActionTypeEnum.PasteReport, Designing);
            ShowActions(show);
        }

        void UpdateUIFont(bool show)
        {
            Field f = _state.Field;
            bool on = Designing && f != null;
            // These Text values feed the font name and font size boxes.
            Act(ActionTypeEnum.FontName, on).Text = on ? f.Font.Name : string.Empty;
            Act(ActionTypeEnum.FontSize, on).Text = on ? f.Font.Size.ToString() : string.Empty;
            Act(ActionTypeEnum.FontSizeUp, on);
            Act(ActionTypeEnum.FontSizeDown, on);
            Act(ActionTypeEnum.FontBold, on).Pressed = on && f.Font.Bold;
            Act(ActionTypeEnum.FontItalic, on).Pressed = on && f.Font.Italic;
            Act(ActionTypeEnum.FontUnderline, on).Pressed = on && f.Font.Underline;
            Action text = Act(ActionTypeEnum.TextColor, on);
            // Without a field the text color keeps its last value, or black the first time.
            text.Color = on ? f.ForeColor : (text.Color.IsEmpty ? Color.Black : text.Color);
            // the fill color also paints the selected section when no field is selected
            Action fill = Act(ActionTypeEnum.FillColor, on || (Designing && _designer.SelectedSection != null));
            // Fill shows the field's back color, else the selected section's, else keeps its last
            // color, or white the first time.
            if (on)
                fill.Color = f.BackColor;
            else if (_designer.SelectedSection != null && _state.Report != null)
                fill.Color = _designer.SelectedSection.BackColor;
            else if (fill.Color.IsEmpty)
                fill.Color = Color.White;
            ShowActions(show);
        }

        /// <summary>
        /// The report and SIF shown on the status bar.
        /// </summary>
        void UpdateUIData(bool show)
        {
            // "Report: " plus the designed report's name, or "(none)".
            Act(ActionTypeEnum.SelectedReport, true).Text = "Report: " + (_state.Report != null ? _state.Report.ReportName : "(none)");
            // GetFileName keeps only the file name; a null sifName shows "SIF: " alone.
            Act(ActionTypeEnum.SifName, true).Text = "SIF: " + System.IO.Path.GetFileName(sifName ?? string.Empty);
            ShowActions(show);
        }

        /// <summary>
        /// The field tools: the armed one is pressed (the arrow when none is), and the drop-downs
        /// list the data fields, the other reports and the common fields.
        /// </summary>
        void UpdateUIFields(bool show)
        {
            bool on = Designing && _state.Report != null;
            // The armed tool is the ribbon item stored as the designer's CreateFieldInfo; anything
            // else counts as no armed tool.
            RibbonItem armed = _designer.CreateFieldInfo as RibbonItem;
            string armedTag = armed != null ? armed.Tag as string : null;
            // The arrow is pressed when no ribbon item is armed.
            Act(ActionTypeEnum.FieldArrow, on).Pressed = armed == null;
            foreach (ActionTypeEnum type in s_fieldActions)
                Act(type, on).Pressed = armedTag == type.ToString();

            // Outside design the data field menus get no entries.
            string[] fields = on ? DataFieldList(_state.Report) : new string[0];
            UpdateDropDownField(rbtnFieldDataField, fields);
            UpdateDropDownField(rbtnFieldCheckBox, fields);
            UpdateDropDownField(rbtnFieldRtf, fields);
            UpdateDropDownField(rbtnFieldBarCode, fields);
            List<string> reports = new List<string>();
            // Subreport entries list every other report of the template, never the designed one.
            foreach (ReportItem ri in _reportList.Items)
            {
                if (ri._report != _state.Report)
                    reports.Add(ri.ToString());
            }
            UpdateDropDownField(rbtnFieldSubReport, reports.ToArray());
            UpdateDropDownField(rbtnFieldBoundPicture, new string[] { "Complete", "Pictures" });
            UpdateDropDownField(rbtnFieldCommonCalculated, CommonFields.Infos);
            // UpdateDropDownField enables a menu by its entries: the tools are off outside design
            foreach (RibbonMenu m in new RibbonMenu[] { rbtnFieldDataField, rbtnFieldCheckBox, rbtnFieldRtf, rbtnFieldBarCode, rbtnFieldSubReport, rbtnFieldBoundPicture, rbtnFieldCommonCalculated })
            {
                m.Enabled = m.Enabled && on;
                // Copies the menu's final state into its Action, found by parsing the menu's Tag.
                _actions[(ActionTypeEnum)Enum.Parse(typeof(ActionTypeEnum), (string)m.Tag)].Enabled = m.Enabled;
            }
            // The refilled menus hold new entries, which wiring hooks to the dispatcher.
            WireRibbonItems();
            ShowActions(show);
        }

        /// <summary>
        /// The data fields of a report's data source, read again only when the source changes.
        /// </summary>
        string[] DataFieldList(C1Report report)
        {
            // The cache key joins connection string and record source with a bar, such as
            // "conn|Items"; the field list is read again only when the key changes.
            string key = report.DataSource.ConnectionString + "|" + report.DataSource.RecordSource;
            if (key != _fieldListKey)
            {
                _fieldListKey = key;
                try
                {
                    // A null list becomes an empty one.
                    _fieldList = report.DataSource.GetDBFieldList(true) ?? new string[0];
                }
                catch (Exception)
                {
                    // A failed read also caches an empty list under the new key, so it is not
                    // retried until the source changes.
                    _fieldList = new string[0];
                }
            }
            return _fieldList;
        }

        void UpdateUITools(bool show)
        {
            // Pressed follows the Properties page's visibility.
            Act(ActionTypeEnum.ShowPropertyGrid, Designing).Pressed = dtpProperties.Visible;
            Act(ActionTypeEnum.Preview, Designing && _state.Report != null);
            // Zoom needs no render and, in design, a report; in preview, at least one page.
            Act(ActionTypeEnum.Zoom, !_state.PreviewRendering && (_state.DesignMode ? _state.Report != null : _state.PageCount > 0));
            ShowActions(show);
        }

        void UpdateUIFormat(bool show)
        {
            Field f = _state.Field;
            bool on = Designing && f != null;
            // ha starts as Left so it has a value when no field is selected; the buttons then stay
            // unpressed because on is false.
            TextHorzAlign ha = TextHorzAlign.Left;
            TextVertAlign va;
            // Only the horizontal part of the field's alignment sets the buttons.
            if (on)
                GetAlign(f.Align, out ha, out va);
            Act(ActionTypeEnum.TextAlignLeft, on).Pressed = on && ha == TextHorzAlign.Left;
            Act(ActionTypeEnum.TextAlignCenter, on).Pressed = on && ha == TextHorzAlign.Center;
            Act(ActionTypeEnum.TextAlignRight, on).Pressed = on && ha == TextHorzAlign.Right;
            Act(ActionTypeEnum.TextAlignJustify, on).Pressed = on && ha == TextHorzAlign.Justify;
            ShowActions(show);
        }

        void UpdateUIGrid(bool show)
        {
            // Pressed follows the grid even while the buttons are disabled.
            Act(ActionTypeEnum.ShowGrid, Designing).Pressed = _designer.Grid.Visible;
            Act(ActionTypeEnum.SnapToGrid, Designing).Pressed = _designer.Grid.Snap;
            ShowActions(show);
        }

        void UpdateUIControlAlignment(bool show)
        {
            // Aligning needs at least two selected fields.
            bool on = Designing && _state.Fields.Length > 1;
            Act(ActionTypeEnum.AlignLeft, on);
            Act(ActionTypeEnum.AlignRight, on);
            Act(ActionTypeEnum.AlignTop, on);
            Act(ActionTypeEnum.AlignBottom, on);
            ShowActions(show);
        }

        void UpdateUISize(bool show)
        {
            // Matching sizes needs at least two selected fields.
            bool on = Designing && _state.Fields.Length > 1;
            Act(ActionTypeEnum.SameWidth, on);
            Act(ActionTypeEnum.SameHeight, on);
            Act(ActionTypeEnum.SameSize, on);
            ShowActions(show);
        }

        void UpdateUIPosition(bool show)
        {
            // Ordering needs at least one selected field.
            bool on = Designing && _state.Fields.Length > 0;
            Act(ActionTypeEnum.BringToFront, on);
            Act(ActionTypeEnum.SendToBack, on);
            ShowActions(show);
        }

        void UpdateUIPageSetup(bool show)
        {
            C1Report r = _state.Report;
            bool on = Designing && r != null;
            bool landscape = on && r.Layout.Orientation == OrientationEnum.Landscape;
            Act(ActionTypeEnum.Portrait, on).Pressed = on && !landscape;
            Act(ActionTypeEnum.Landscape, on).Pressed = landscape;
            Act(ActionTypeEnum.PaperSize, on);
            // With a report, Columns shows whether its layout has more than one column and
            // do2Columns is set to match; without one, the button shows do2Columns as it stands.
            Act(ActionTypeEnum.Columns, on).Pressed = on ? r.Layout.Columns > 1 : do2Columns;
            if (on)
                do2Columns = r.Layout.Columns > 1;
            ShowActions(show);
        }

        void UpdateUIPreviewPrint(bool show)
        {
            // Print needs the preview, no render and at least one page.
            Act(ActionTypeEnum.PreviewPrint, !_state.DesignMode && !_state.PreviewRendering && _state.PageCount > 0);
            Act(ActionTypeEnum.ClosePreview, !_state.DesignMode);
            ShowActions(show);
        }

        void UpdateUIZoom(bool show)
        {
            // Rounds the factor to a whole percent: 0.754 shows "75%".
            int percent = (int)Math.Round(CurrentZoom * 100);
            Act(ActionTypeEnum.ZoomLabel, true).Text = percent + "%";
            // The slider is disabled while rendering; its position comes from
            // ZoomFactorToZoomSlider.
            Act(ActionTypeEnum.ZoomSlider, !_state.PreviewRendering).Value = ZoomFactorToZoomSlider(percent);
            ShowActions(show);
        }

        void UpdateUINavigation(bool show)
        {
            // Navigation needs the preview, no render and at least one page.
            bool on = !_state.DesignMode && !_state.PreviewRendering && _state.PageCount > 0;
            // On the first of five pages (index 0), First and Previous are off, Next and Last on,
            // and the box shows 1.
            Act(ActionTypeEnum.FirstPage, on && _state.PageIndex > 0);
            Act(ActionTypeEnum.PreviousPage, on && _state.PageIndex > 0);
            Act(ActionTypeEnum.NextPage, on && _state.PageIndex < _state.PageCount - 1);
            Act(ActionTypeEnum.LastPage, on && _state.PageIndex < _state.PageCount - 1);
            Act(ActionTypeEnum.PageNo, on).Text = on ? (_state.PageIndex + 1).ToString() : string.Empty;
            // Back needs a history entry before the current one, Forward one after it.
            Act(ActionTypeEnum.PreviousView, on && _preview.CurrentHistoryEntryIndex > 0);
            Act(ActionTypeEnum.NextView, on && _preview.CurrentHistoryEntryIndex < _preview.ViewHistory.Count - 1);
            ShowActions(show);
        }

        void UpdateUIPreviewTools(bool show)
        {
            bool on = !_state.DesignMode && !_state.PreviewRendering;
            Act(ActionTypeEnum.HandTool, on).Pressed = _preview.MouseMode == MouseModeEnum.Pan;
            Act(ActionTypeEnum.TextSelectTool, on).Pressed = _preview.MouseMode == MouseModeEnum.TextSelection;
            // Pressed follows the Find page's visibility.
            Act(ActionTypeEnum.PreviewFind, on).Pressed = dtpPreviewFind.Visible;
            ShowActions(show);
        }

        void UpdateUIExport(bool show)
        {
            // Export needs the preview, no render and a report.
            bool on = !_state.DesignMode && !_state.PreviewRendering && _state.Report != null;
            Act(ActionTypeEnum.PreviewExport, on);
            Act(ActionTypeEnum.ExportReport, on);
            ShowActions(show);
        }

        void UpdateUIPreviewStatusBar(bool show)
        {
            // Refreshes the state first, so the page text is current even when this runs on its
            // own.
            UpdateState();
            // PageIndex 2 of 10 pages shows "Page 3 of 10"; with no pages it shows "Rendering..."
            // or "No pages".
            Act(ActionTypeEnum.PageInfo, true).Text = _state.PageCount > 0
                ? string.Format("Page {0} of {1}", _state.PageIndex + 1, _state.PageCount)
                : (_state.PreviewRendering ? "Rendering..." : "No pages");
            // The error button is on only while its tooltip holds a message.
            Act(ActionTypeEnum.ErrorToClipboard, !string.IsNullOrEmpty(rbtnRenderError.ToolTip));
            ShowActions(show);
        }

        /// <summary>
        /// The remaining commands, then every ribbon item shows its action (all of the ribbon, or
        /// only the preview's status bar items when statusOnly).
        /// </summary>
        void UpdateCommands(bool statusOnly)
        {
            // a template opened for the report designer (_noFile) is left by saving or cancelling
            Act(ActionTypeEnum.Exit, !_noFile);
            Act(ActionTypeEnum.SaveAndExit, _noFile);
            Act(ActionTypeEnum.CancelAndExit, _noFile);
            if (_state.DesignMode)
            {
                // a new design session forgets the last render error
                rbtnRenderError.ToolTip = null;
            }
            // Hooks any items added since the last wiring before they are shown.
            WireRibbonItems();
            // statusOnly pushes only the status bar's right pane; otherwise every ribbon item is
            // updated.
            if (statusOnly)
            {
                UpdateRibbonItems(sbMain.RightPaneItems);
            }
            else
            {
                UpdateRibbonItems(AllRibbonItems());
            }
            // labels changed their text: place the status bar's items again
            sbMain.Relayout();
        }

        /// <summary>
        /// Updates the report list after reports were added, renamed or removed: names, icons
        /// and the status bar's report.
        /// </summary>
        void UpdateReportList()
        {
            _reportList.BeginUpdate();
            foreach (ListViewItem item in _reportList.Items)
            {
                ReportItem ri = item as ReportItem;
                // Only items whose text differs from their report's name are renamed.
                if (ri != null && ri._report != null && item.Text != ri._report.ReportName)
                    item.Text = ri._report.ReportName;
            }
            _reportList.UpdateIcons();
            _reportList.EndUpdate();
            // Sets the status bar's report name without showing it at once.
            UpdateUIData(false);
        }

        /// <summary>
        /// Brings the Reports page forward (in design mode) with the selected report in view.
        /// </summary>
        void DoShowReportList()
        {
            // The list is updated in both modes; the page is brought forward in design mode only.
            UpdateReportList();
            if (!_reportDesignMode)
                return;
            dtpReports.Show();
            // With reports but none selected, the first one is selected.
            if (_reportList.SelectedIndex < 0 && _reportList.Items.Count > 0)
                _reportList.SelectedIndex = 0;
            if (_reportList.SelectedIndex >= 0)
                _reportList.Items[_reportList.SelectedIndex].EnsureVisible();
            _reportList.Focus();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The timer is stopped and disposed, then cleared.
                if (_timer != null)
                {
                    _timer.Stop();
                    _timer.Dispose();
                    _timer = null;
                }
                // Disposing components also releases toolTip1 and _reportRender, which were added
                // to it.
                if (components != null)
                    components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion
    }
}
