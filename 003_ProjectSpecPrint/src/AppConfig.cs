/*
 * Copies the report designer's grid, color, undo and subreport settings and the owner form's
 * export, startup, script-editor and list preferences into an options dialog, and writes them back
 * only if the dialog returns OK. After a write-back the preferences are saved through a
 * UserPreferences object built around the owner form and stored by AppSettings under the
 * "preferences" key, which loading reads with the same key. Save and load catch every exception
 * and report it only as a false result. FormState wraps a form and exposes its window state and
 * bounds as properties with declared defaults.
 */
using System.Windows.Forms;
using System.Drawing.Imaging;
using System.ComponentModel;
using System.Drawing;
using C1.Win.C1Report;
using C1.Win.C1ReportDesigner;
using System.Drawing.Printing;
using System.Data.OleDb;

namespace ProjectSpecPrint
{
    public class AppConfig
    {
        /// <summary>
        /// Owner form whose designer and preference members are read before the dialog opens and
        /// written after it closes with OK.
        /// </summary>
        private MainForm _owner;

        public AppConfig(MainForm owner)
        {
            _owner = owner;
        }

        /// <summary>
        /// On any result other than OK the method returns at once, so no designer setting or owner
        /// field changes and nothing is saved.
        /// </summary>
        public DialogResult ShowDialog()
        {
            using(ProjectSpecPrint.Forms.OptionForm dlg = new ProjectSpecPrint.Forms.OptionForm())
            {

                // The designer is fetched once, so the grid values written back go to the same
                // instance they were read from.
                C1.Win.C1ReportDesigner.C1ReportDesigner designer = _owner.Designer;
                dlg.GridUnits = designer.Grid.Units;
                dlg.GridSpacing = designer.Grid.CustomSpacing;
                dlg.ShowGrid = designer.Grid.Visible;
                dlg.SnapToGrid = designer.Grid.Snap;
                dlg.GridColorMajor = designer.Grid.ColorMajor;
                dlg.GridColorMinor = designer.Grid.ColorMinor;
                dlg.FieldEdgeColor = designer.ColorFieldEdge;
                dlg.EnableUndo = designer.UndoStack.Enabled;
                dlg.ShowSubreportContent = designer.ShowSubreportContent;
                dlg.DefaultExportFormat = _owner._defaultExportIndex;
                dlg.LoadOnStartup = _owner._loadOnStartUp;
                dlg.EmbedImages = _owner._embedImages;
                dlg.AutoSave = _owner._autoSave;
                dlg.ShowExportOptions = _owner._showExportOptions;

                dlg.CategorizeProperties = _owner.CategorizeProperties;
                dlg.SortReportList = _owner.SortReportList;
                dlg.UseFieldWrappers = _owner.UseFieldWrappers;
                dlg.SyntaxCheck = _owner._syntaxCheck;
                dlg.SyntaxColoring = _owner._syntaxColoring;
                dlg.ScriptEditorFont = _owner._scriptEditorFont;

                DialogResult ret = dlg.ShowDialog();
                if (ret != DialogResult.OK)
                    return ret;

                // The designer settings are written first, then the owner's members, and only then
                // SaveAppState; saving earlier would store the old values.
                designer.Grid.Units = dlg.GridUnits;
                designer.Grid.CustomSpacing = dlg.GridSpacing;
                designer.Grid.Visible = dlg.ShowGrid;
                designer.Grid.Snap = dlg.SnapToGrid;
                designer.Grid.ColorMajor = dlg.GridColorMajor;
                designer.Grid.ColorMinor = dlg.GridColorMinor;
                designer.ColorFieldEdge = dlg.FieldEdgeColor;
                designer.UndoStack.Enabled = dlg.EnableUndo;
                designer.ShowSubreportContent = dlg.ShowSubreportContent;
                _owner._defaultExportIndex = dlg.DefaultExportFormat;
                _owner._loadOnStartUp = dlg.LoadOnStartup;
                _owner._embedImages = dlg.EmbedImages;
                _owner._autoSave = dlg.AutoSave;
                _owner._showExportOptions = dlg.ShowExportOptions;

                _owner.CategorizeProperties = dlg.CategorizeProperties;
                _owner.UseFieldWrappers = dlg.UseFieldWrappers;
                _owner._syntaxCheck = dlg.SyntaxCheck;
                _owner._syntaxColoring = dlg.SyntaxColoring;
                _owner._scriptEditorFont = dlg.ScriptEditorFont;
                _owner.SortReportList = dlg.SortReportList;

                // The result of the save is not checked, so the OK result is returned even when
                // saving fails.
                SaveAppState();

                return ret;
            }
        }

        /// <summary>
        /// Builds a UserPreferences object over the owner and hands it to AppSettings; any
        /// exception becomes a false return.
        /// </summary>
        public bool SaveAppState()
        {
            try
            {
                UserPreferences state = new UserPreferences(_owner);
                ProjectSpecPrint.Util.AppSettings.SaveObject("preferences", state);
                return true;
            }
            catch { }
            return false;
        }

        /// <summary>
        /// Reads the "preferences" key that SaveAppState writes, so both methods must use the same
        /// key string; a failure returns false.
        /// </summary>
        public bool LoadAppState()
        {
            try
            {
                UserPreferences state = new UserPreferences(_owner);
                ProjectSpecPrint.Util.AppSettings.LoadObject("preferences", state);
                return true;
            }
            catch { }
            return false;
        }
    }

    class FormState
    {
        private Form _owner;

        public FormState(Form owner)
        {
            _owner = owner;
        }

        internal Form Owner
        {
            get { return _owner; }
        }

        [DefaultValue(FormWindowState.Normal)]
        public FormWindowState WindowState
        {
            set { _owner.WindowState = value; }
            get { return _owner.WindowState; }
        }

        /// <summary>
        /// The default "0,0,0,0" equals Rectangle.Empty, which the getter returns for a minimized
        /// or maximized form.
        /// </summary>
        [DefaultValue(typeof(Rectangle), "0,0,0,0")]
        public Rectangle WindowPosition
        {
            get
            {
                // When minimized or maximized, Bounds does not give the normal-state size, so
                // Empty is reported in its place.
                if (_owner.WindowState != FormWindowState.Normal)
                    return Rectangle.Empty;

                return _owner.Bounds;
            }
            set
            {
                // The setter reads the form's current state, so its effect depends on whether
                // WindowState was assigned first; an Empty value (width 0) saved from a maximized
                // form is skipped and the form keeps its bounds.
                if (_owner.WindowState == FormWindowState.Normal
                    && value.Width > 0 && value.Height > 0)
                {
                    _owner.Bounds = value;
                }
            }
        }
    }
}
